''' <summary>
''' Shows up to four live engine channels as stacked strip charts with two draggable measurement
''' cursors. A timer copies the selected realTimeData value for each strip into graphData's raw
''' buffers. It first fills slots 0 to maxDataLength, then scrolls them left one slot per tick.
''' Every repaint rescales the raw buffers into screen coordinates and draws the grid, traces and
''' cursors, while MoveGrid lays out the strips and the left control panel and collapses strips
''' whose channel is Off. setupFinishedFlag stays False while the constructor builds controls, so
''' the change handlers and layout code do nothing until it is set. Channel choices and limits
''' persist through the shared realTimePlotChannel, realTimePlotMin and realTimePlotMax arrays, and
''' window bounds through saveWindow.
''' </summary>
Public Class frmRealTimePlot
    ''' <summary>
    ''' Arrays declared with this constant run from 0 to 4, but every loop over them in this form
    ''' uses only indices 0 to 3.
    ''' </summary>
    Private Const NUM_PLOTS As Integer = 4

    Dim cursorAColor As Color = Color.Red
    Dim cursorAPen As New Pen(cursorAColor, 1)
    Dim cursorBColor As Color = Color.Blue
    Dim cursorBPen As New Pen(cursorBColor, 1)

    Dim gridBackgroundColor As Color = Me.BackColor
    Dim gridColor As Color = Color.Black
    Dim plotBackgroundColor As Color = Color.Black
    Dim plotLineColor As Color = Color.LimeGreen
    Dim plotLinePen As New Pen(plotLineColor, 1)
    Dim plotGridColor As Color = Color.Green
    ''' <summary>
    ''' Both grid pens are switched to dashed in SetupFrame; plotGridPen draws strip borders and
    ''' plotGridPen1 the quarter lines inside live strips.
    ''' </summary>
    Dim plotGridPen As New Pen(plotGridColor, 0.1)
    Dim plotGridPen1 As New Pen(Color.LightGreen, 0.1)

    ''' <summary>
    ''' Index into saveWindow for this form; the same value, 26, is written to windowWithFocus when
    ''' the form is activated.
    ''' </summary>
    Dim windowNumber As Integer
    Dim startButton As Button
    Dim startFlag As Boolean
    ''' <summary>
    ''' False while the constructor builds controls; every change handler, MoveGrid and DrawGraph
    ''' check it, so selections made programmatically during setup have no effect.
    ''' </summary>
    Dim setupFinishedFlag As Boolean
    ''' <summary>
    ''' Shared store for raw x, y and time buffers, their screen-scaled copies, per-strip y limits
    ''' and window rectangles, the last filled slot and both cursor slots.
    ''' </summary>
    Dim graphData As realTimegraphType
    ''' <summary>
    ''' Next slot to write while the buffer is filling; Timer1_Tick advances it up to maxDataLength.
    ''' </summary>
    Dim currentDataIndex As Integer
    ''' <summary>
    ''' True while the buffer is still filling from slot 0; once False, each tick scrolls the buffer
    ''' instead of appending.
    ''' </summary>
    Dim fillingBufferFlag As Boolean

    Dim timeRange(NUM_PLOTS) As RadioButton
    Dim timeRangeLabel As Label
    Dim timeLabel As Label

    Dim channelCombo(NUM_PLOTS) As MyComboBox
    Dim maxText(NUM_PLOTS) As MyTextBox
    Dim maxLabel(NUM_PLOTS) As Label
    Dim minText(NUM_PLOTS) As MyTextBox
    Dim currentValueLabel(NUM_PLOTS) As Label
    Dim minLabel(NUM_PLOTS) As Label

    ''' <summary>
    ''' Only indices 0 and 1 are created; they are the headers above the cursor A and B value
    ''' columns.
    ''' </summary>
    Dim cursorLabel(NUM_PLOTS - 2) As Label
    Dim cursorALabel(NUM_PLOTS) As Label
    Dim cursorBLabel(NUM_PLOTS) As Label

    ''' <summary>
    ''' One .NET numeric format string and one unit per combo entry, indexed by SelectedIndex from 0
    ''' (Off) to 30, so this order must match buildCombo and the Select Case blocks that read
    ''' realTimeData.
    ''' </summary>
    Dim channelFormat(30) As String
    Dim channelUnit(30) As String

    Dim mouseX, mouseY As Integer
    Dim mouseDownFlag As Boolean
    ''' <summary>
    ''' Screen x where cursor A was last drawn; PlotMouseDown hit-tests against it and AdjustCursor
    ''' converts it back to a sample slot.
    ''' </summary>
    Dim cursorAx As Single
    Dim moveCursorAFlag As Boolean
    Dim cursorBx As Single
    Dim moveCursorBFlag As Boolean

    Dim movePlotFlag As Boolean
    Dim plotX1, plotX2 As Integer
    ''' <summary>
    ''' Highest buffer slot in use, ten slots per second of the selected time range (150 for the
    ''' default 15 s); it must stay inside the 2048 slots allocated in InitGraphicsData.
    ''' </summary>
    Dim maxDataLength As Integer

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Cleared before any dynamic control exists, so the handlers raised while SetupFrame
        ' selects items and radio buttons are ignored.
        setupFinishedFlag = False
        Me.DoubleBuffered = True 'to stop flickering during screen updates
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' Add any initialization after the InitializeComponent() call.

        InitGraphicsData()
        ' MoveGrid does nothing during this call because setupFinishedFlag is still False, so the
        ' controls are first placed later, when SetupWindow calls MoveGrid.
        SetupFrame()

        Text = "Real Time Plot"
        windowNumber = 26

        startFlag = False
        ' From here on, change handlers, MoveGrid and DrawGraph act on their events.
        setupFinishedFlag = True
        ' Samples are taken at the same rate as the main form's timer ticks.
        Timer1.Interval = frmMain.Timer1.Interval
    End Sub

    Private Sub InitGraphicsData()
        ' Allocates slots 0 to 2048 for x and time and 0 to 2048 by 0 to 4 for y. This bounds
        ' maxDataLength, and the largest time range, 60 s, needs only 600 slots.
        ReDim graphData.xRaw(2048)
        ReDim graphData.timeCounter(2048)
        ReDim graphData.yRaw(2048, 4)
        ReDim graphData.xData(2048, 4)
        ReDim graphData.yData(2048, 4)
        ReDim graphData.yMin(4)
        ReDim graphData.yMax(4)
        ReDim graphData.windowHeight(4)
        ReDim graphData.windowLeft(4)
        ReDim graphData.windowTop(4)
        ReDim graphData.windowWidth(4)
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        'this is to allow commandline use of keyboard
        windowWithFocus = 26
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
        'this is to allow commandline use of keyboard
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Copies each strip's channel index and limit text into the shared arrays. buildCombo reads
    ''' the channel back and SetupFrame reads the limits back the next time the form is built.
    ''' </summary>
    Public Sub saveData()       'call before shutdown
        Dim i As Integer

        For i = 0 To 3
            realTimePlotChannel(i) = channelCombo(i).SelectedIndex
            realTimePlotMax(i) = maxText(i).Text
            realTimePlotMin(i) = minText(i).Text
        Next i
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close started by the user clears the stored open flag; closes for other reasons
        ' leave it unchanged.
        If e.CloseReason = CloseReason.UserClosing Then 'closing from user action, hide instead
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        saveData()
        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so
        ' this instance keeps its buffers and controls and SetupWindow can show it again.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Restores saved bounds only while the form is in Normal state, then applies the saved
    ''' WindowState, shows the form and performs the first real layout, since the constructor's
    ''' MoveGrid call was skipped.
    ''' </summary>
    Public Sub SetupWindow()       'use to open window
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        MoveGrid()
        fixUnits()
    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are stored only in Normal state, so a maximized or minimized size never
        ' overwrites the size to restore.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub LeftPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles LeftPanel.Paint
        Dim myPen As Pen = New System.Drawing.Pen(Drawing.Color.Black, 1)
        Dim i As Integer

        ' Draws separators: a line at each strip top out to windowLeft, one under the last strip,
        ' and vertical lines at x 150 and 200 that frame the cursor A and B value columns MoveGrid
        ' places at 160 and 210.
        For i = 0 To 3
            e.Graphics.DrawLine(myPen, 0, graphData.windowTop(i), graphData.windowLeft(i), graphData.windowTop(i))
        Next i
        e.Graphics.DrawLine(myPen, 0, graphData.windowTop(3) + graphData.windowHeight(3), graphData.windowWidth(3), graphData.windowTop(3) + graphData.windowHeight(3))
        e.Graphics.DrawLine(myPen, 150, Me.ClientRectangle.Top, 150, graphData.windowTop(3) + graphData.windowHeight(3))
        e.Graphics.DrawLine(myPen, 200, Me.ClientRectangle.Top, 200, graphData.windowTop(3) + graphData.windowHeight(3))
        ' The pen is created for each paint and disposed here.
        myPen.Dispose()
    End Sub

    Private Sub frmRealTimePlot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        DrawGraph(e.Graphics)
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' After a drag-resize the new bounds are stored, the strips are laid out again and the
        ' whole form is repainted.
        SaveFormPosition()
        MoveGrid()
        Refresh()
    End Sub

    ''' <summary>
    ''' Refills all four channel lists with the same 31 entries, indices 0 to 30. Their order fixes
    ''' the channel numbering used by fixUnits, LoadGraphicsData and updateRealTimeData.
    ''' </summary>
    Public Sub buildCombo()
        Dim i As Integer
        Dim tempByte As Byte

        For i = 0 To 3
            channelCombo(i).Items.Clear()
            channelCombo(i).Items.Add("Off")
            channelCombo(i).Items.Add("RPM")
            channelCombo(i).Items.Add("TPS")
            channelCombo(i).Items.Add("MAP")
            ' Entry 4 is always added, with placeholder text when ignitionOnlyFlag is set, so
            ' every later entry keeps its index.
            If ignitionOnlyFlag Then
                channelCombo(i).Items.Add("Not Available")
            Else
                channelCombo(i).Items.Add("Fuel Open Time")
            End If
            channelCombo(i).Items.Add("Ignition Angle")
            channelCombo(i).Items.Add("Air")
            channelCombo(i).Items.Add("Coolant")
            channelCombo(i).Items.Add("Battery")
            channelCombo(i).Items.Add(engineData.analogChannelName(0).nameString)
            channelCombo(i).Items.Add(engineData.analogChannelName(1).nameString)
            channelCombo(i).Items.Add(engineData.analogChannelName(2).nameString)
            channelCombo(i).Items.Add(engineData.analogChannelName(3).nameString)
            channelCombo(i).Items.Add(engineData.analogChannelName(4).nameString)
            channelCombo(i).Items.Add(engineData.analogChannelName(5).nameString)
            channelCombo(i).Items.Add(engineData.analogChannelName(6).nameString)
            channelCombo(i).Items.Add(engineData.analogChannelName(7).nameString)
            channelCombo(i).Items.Add("IAC Position")
            channelCombo(i).Items.Add("Digital Input #1")
            channelCombo(i).Items.Add("Digital Input #2")
            channelCombo(i).Items.Add("Digital Input #3")
            channelCombo(i).Items.Add("Digital Input #4")
            channelCombo(i).Items.Add("Digital Input #5")
            channelCombo(i).Items.Add("Digital Input #6")
            channelCombo(i).Items.Add("Digital Input #7")
            channelCombo(i).Items.Add(engineData.frequencyChannelName(0).nameString)
            channelCombo(i).Items.Add(engineData.frequencyChannelName(1).nameString)
            channelCombo(i).Items.Add(engineData.frequencyChannelName(2).nameString)
            channelCombo(i).Items.Add(engineData.frequencyChannelName(3).nameString)
            channelCombo(i).Items.Add("Lambda #1")
            channelCombo(i).Items.Add("Lambda #2")
        Next i

        ' 30 is the last entry index; a stored channel outside 0 to 30 falls back to 0 (Off), and
        ' the stored value is corrected as well.
        tempByte = 30
        For i = 0 To 3
            If realTimePlotChannel(i) <= tempByte And realTimePlotChannel(i) >= 0 Then
                ' Setting SelectedIndex raises channelSelectedIndexChanged, which acts only once
                ' setupFinishedFlag is True.
                channelCombo(i).SelectedIndex = realTimePlotChannel(i)
            Else
                channelCombo(i).SelectedIndex = 0
                realTimePlotChannel(i) = 0
            End If
        Next i
        fixUnits()
    End Sub

    Private Sub fixUnits()
        Dim i As Integer

        ' SetupUnits runs before the format and unit fields of realTimeData are copied into the
        ' lookup tables.
        SetupUnits()
        ' Off gets blank entries; strips set to Off hide their min and max boxes and blank their
        ' value labels, so these entries do not appear on screen.
        channelFormat(0) = ""
        channelUnit(0) = ""
        channelFormat(1) = realTimeData.rpm.format : channelUnit(1) = realTimeData.rpm.unit
        channelFormat(2) = realTimeData.tps.format : channelUnit(2) = realTimeData.tps.unit
        channelFormat(3) = realTimeData.map.format : channelUnit(3) = realTimeData.map.unit
        channelFormat(4) = realTimeData.fuel.format : channelUnit(4) = realTimeData.fuel.unit
        channelFormat(5) = realTimeData.ignition.format : channelUnit(5) = realTimeData.ignition.unit
        channelFormat(6) = realTimeData.air.format : channelUnit(6) = realTimeData.air.unit
        channelFormat(7) = realTimeData.water.format : channelUnit(7) = realTimeData.water.unit
        channelFormat(8) = realTimeData.battery.format : channelUnit(8) = realTimeData.battery.unit
        ' Entries 17 to 28 (IAC position, digital inputs, frequencies) show whole numbers and 9 to
        ' 16 and 29 to 30 show two decimals: 12.3456 appears as "12" with F0 and "12.35" with F2.
        channelFormat(17) = "F0" : channelUnit(17) = ""
        For i = 18 To 24
            channelFormat(i) = "F0" : channelUnit(i) = ""
        Next i
        For i = 0 To 7
            channelFormat(9 + i) = "F2" : channelUnit(9 + i) = ""
        Next i
        For i = 25 To 28
            channelFormat(i) = "F0" : channelUnit(i) = ""
        Next i
        channelFormat(29) = "F2" : channelUnit(29) = ""
        channelFormat(30) = "F2" : channelUnit(30) = ""
    End Sub

    Private Sub SetupFrame()
        Dim i As Integer

        startButton = New Button
        startButton.Text = "Start"
        startButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        LeftPanel.Controls.Add(startButton)
        AddHandler startButton.Click, AddressOf startButtonClick

        timeLabel = New Label
        ' This header text is replaced by updateCursors on every paint.
        timeLabel.Text = "Interval A->B:"
        Me.Controls.Add(timeLabel)
        timeLabel.ForeColor = Color.White
        timeLabel.BackColor = plotBackgroundColor
        timeLabel.AutoSize = True
        timeLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        timeRangeLabel = New Label
        timeRangeLabel.Text = "Time Range:"
        Me.Controls.Add(timeRangeLabel)
        timeRangeLabel.ForeColor = Color.White
        timeRangeLabel.BackColor = plotBackgroundColor
        timeRangeLabel.AutoSize = True
        timeRangeLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        For i = 0 To 3
            timeRange(i) = New RadioButton
            Me.Controls.Add(timeRange(i))
            timeRange(i).ForeColor = Color.White
            timeRange(i).BackColor = plotBackgroundColor
            timeRange(i).AutoSize = True
            timeRange(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            AddHandler timeRange(i).CheckedChanged, AddressOf timeRangeChanged
        Next i
        ' Each Tag holds a time range in seconds; timeRangeChanged turns it into ten buffer slots
        ' per second, and the same number becomes the button's caption.
        timeRange(0).Tag = 5
        timeRange(1).Tag = 15
        timeRange(2).Tag = 30
        timeRange(3).Tag = 60

        For i = 0 To 3
            timeRange(i).Text = timeRange(i).Tag
        Next i
        ' Preselecting 15 does not reach timeRangeChanged's body during setup, so maxDataLength is
        ' set to the matching 150 further down.
        timeRange(1).Select()

        plotGridPen.DashStyle = Drawing2D.DashStyle.Dash
        plotGridPen1.DashStyle = Drawing2D.DashStyle.Dash

        For i = 0 To 3
            channelCombo(i) = New MyComboBox
            LeftPanel.Controls.Add(channelCombo(i))
            channelCombo(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            channelCombo(i).Width = 130
            ' Tag carries the strip index back to the shared SelectedIndexChanged handler, which
            ' has only the sender.
            channelCombo(i).Tag = i
            channelCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            channelCombo(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)
            channelCombo(i).Tag = i
            AddHandler channelCombo(i).SelectedIndexChanged, AddressOf channelSelectedIndexChanged
        Next i
        ' buildCombo needs the combos created above and restores each strip's saved channel.
        buildCombo()
        LeftPanel.BackColor = Me.BackColor   'use back color to blend so we don't have to handle combo box print repaints

        For i = 0 To 3
            currentValueLabel(i) = New Label
            LeftPanel.Controls.Add(currentValueLabel(i))
            currentValueLabel(i).AutoSize = True
            currentValueLabel(i).TextAlign = ContentAlignment.MiddleRight
            maxLabel(i) = New Label
            LeftPanel.Controls.Add(maxLabel(i))
            maxLabel(i).Text = "Max"
            maxLabel(i).AutoSize = True
            maxLabel(i).ForeColor = Color.Black
            maxLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)
            minLabel(i) = New Label
            LeftPanel.Controls.Add(minLabel(i))
            minLabel(i).Text = "Min"
            minLabel(i).AutoSize = True
            minLabel(i).ForeColor = Color.Black
            minLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)
            maxText(i) = New MyTextBox
            LeftPanel.Controls.Add(maxText(i))
            maxText(i).Width = 50
            ' Tag gives maxTextLostFocus the strip index; limits are checked when focus leaves the
            ' box, not on each keystroke.
            maxText(i).Tag = i
            maxText(i).Enabled = True
            AddHandler maxText(i).LostFocus, AddressOf maxTextLostFocus
            maxText(i).myMaxValue = 100000
            maxText(i).myMinValue = -100000
            maxText(i).TextAlign = HorizontalAlignment.Center
            minText(i) = New MyTextBox
            LeftPanel.Controls.Add(minText(i))
            minText(i).Width = 50
            minText(i).Tag = i
            minText(i).Enabled = True
            AddHandler minText(i).LostFocus, AddressOf minTextLostFocus
            minText(i).myMaxValue = 100000
            minText(i).myMinValue = -100000
            minText(i).TextAlign = HorizontalAlignment.Center
        Next i

        For i = 0 To 1
            cursorLabel(i) = New Label
            LeftPanel.Controls.Add(cursorLabel(i))
            cursorLabel(i).TextAlign = ContentAlignment.MiddleCenter
            cursorLabel(i).AutoSize = True
            cursorLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)
        Next i
        cursorLabel(0).Text = "Cursor" & vbCrLf & "A"
        cursorLabel(1).Text = "Cursor" & vbCrLf & "B"
        cursorLabel(0).ForeColor = cursorAColor
        cursorLabel(1).ForeColor = cursorBColor

        For i = 0 To 3
            cursorALabel(i) = New Label
            LeftPanel.Controls.Add(cursorALabel(i))
            cursorALabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)
            cursorALabel(i).Text = ""
            cursorALabel(i).AutoSize = True

            cursorBLabel(i) = New Label
            LeftPanel.Controls.Add(cursorBLabel(i))
            cursorBLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)
            cursorBLabel(i).Text = ""
            cursorBLabel(i).AutoSize = True
        Next i

        ' LeftPanel already took the earlier BackColor, so the panel keeps the light background
        ' while the plot area behind it turns dark.
        Me.BackColor = plotBackgroundColor

        ' 150 slots equal 15 s at ten slots per second, matching the preselected radio button;
        ' xMax equals it, so slot indices map directly onto the x range.
        maxDataLength = 150
        graphData.xMin = 0
        graphData.xMax = maxDataLength
        For i = 0 To 3
            ' Limits come from the persisted values, which saveData stores as the text of the
            ' limit boxes.
            graphData.yMin(i) = realTimePlotMin(i)
            graphData.yMax(i) = realTimePlotMax(i)
        Next i

        graphData.indexMax = maxDataLength
        ' Initial cursor slots 10 and 20; their readouts stay blank until indexEnd reaches them.
        graphData.cursorAIndex = 10
        graphData.cursorBIndex = 20
        updateData()
    End Sub

    ''' <summary>
    ''' Rewrites each strip's min and max boxes from graphData in the current channel's format, so a
    ''' channel change reformats the existing limits without changing them.
    ''' </summary>
    Private Sub updateData()
        Dim i As Integer
        Dim chan As Byte

        For i = 0 To 3
            chan = channelCombo(i).SelectedIndex
            maxText(i).Text = graphData.yMax(i).ToString(channelFormat(chan))
            minText(i).Text = graphData.yMin(i).ToString(channelFormat(chan))
        Next i
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the button being cleared and for the one being set, so only the
    ''' checked one acts. Picking 30 gives maxDataLength 300: the x axis spans 300 slots, and
    ''' filling resumes from the current currentDataIndex.
    ''' </summary>
    Private Sub timeRangeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFinishedFlag Then
            Dim myRadioButton As RadioButton = sender
            If myRadioButton.Checked Then
                maxDataLength = myRadioButton.Tag * 10
                graphData.xMax = maxDataLength
                graphData.indexMax = maxDataLength
                fillingBufferFlag = True
            End If
        End If
    End Sub

    Private Sub channelSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFinishedFlag Then
            Dim i As Integer
            Dim channel As MyComboBox = sender
            Dim chan As Integer

            i = channel.Tag
            chan = channelCombo(i).SelectedIndex
            ' Selecting a real channel sets indexEnd to 0, so no trace is drawn and cursor
            ' readouts stay blank until the next timer tick sets indexEnd again; the layout is
            ' redone because Off strips are shorter.
            If chan <> 0 Then
                graphData.indexEnd = 0
            End If
            updateData()
            MoveGrid()
            Me.Refresh()
        End If
    End Sub

    Private Sub startButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer

        ' Start clears currentDataIndex and sets fillingBufferFlag, so the buffer is refilled from
        ' slot 0. Stop only halts the timer and leaves the buffer as it is, so cursors can still
        ' be moved over it.
        startFlag = Not startFlag
        If startFlag Then
            Timer1.Enabled = True
            startButton.Text = "Stop"
            fillingBufferFlag = True
            currentDataIndex = 0
        Else
            Timer1.Enabled = False
            startButton.Text = "Start"
        End If

        For i = 0 To 3
        Next i
    End Sub

    Private Sub MoveGrid()
        Dim i, chan As Integer
        Dim x, totalHeight, topMargin, height, yNormal, yHigh, top, leftMargin, left, x1, x2, width, height1 As Single
        Dim count As Integer

        If setupFinishedFlag Then
            ' Header controls sit at fixed positions in the top row, above the first strip.
            timeLabel.Location = New Point(300, 5)

            startButton.Location = New Point(35, 5)

            timeRangeLabel.Location = New Point(425, 5)
            For i = 0 To 3
                timeRange(i).Location = New Point(500 + i * 50, 5)
            Next i

            ' The panel fills the whole client height at a fixed 250 px width, so every strip
            ' starts at x 250 and is as wide as the rest of the client area.
            LeftPanel.Location = New Point(0, 0)
            LeftPanel.Height = Me.ClientSize.Height
            LeftPanel.Width = 250

            ''print header at top of plots
            top = LeftPanel.Top
            leftMargin = LeftPanel.Left + LeftPanel.Width

            height = (LeftPanel.Height - 40) / 4
            ' Off strips are counted so they can shrink to height1, 30 px, while the live strips
            ' share what is left of totalHeight, the client height minus 40.
            count = 0
            For i = 0 To 3
                chan = channelCombo(i).SelectedIndex
                If chan = 0 Then count += 1
            Next i

            height1 = 30
            totalHeight = LeftPanel.Height - 40

            ' With a client height of 640 and one Off strip, totalHeight is 600 and each of the
            ' three live strips gets (600 - 30) / 3 = 190 px. With all four Off, no case matches,
            ' but every strip then uses height1, so the default is never used.
            Select Case count
                Case 0
                    height = totalHeight / 4
                Case 1
                    height = (totalHeight - height1) / 3
                Case 2
                    height = (totalHeight - height1 * 2) / 2
                Case 3
                    height = totalHeight - height1 * 3
            End Select

            For i = 0 To 3
                chan = channelCombo(i).SelectedIndex
                graphData.windowLeft(i) = leftMargin
                graphData.windowWidth(i) = Me.ClientSize.Width - leftMargin
                If chan = 0 Then
                    graphData.windowHeight(i) = height1
                Else
                    graphData.windowHeight(i) = height
                End If
                ' Strips are stacked: the first starts 35 px below the panel top, leaving room for
                ' the header row, and each next one starts at the previous top plus its height.
                If i = 0 Then
                    graphData.windowTop(i) = 35 + top
                Else
                    graphData.windowTop(i) = graphData.windowTop(i - 1) + graphData.windowHeight(i - 1)
                End If
            Next i

            For i = 0 To 3
                x = graphData.windowTop(i)

                channelCombo(i).Location = New Point(10, 5 + x)

                cursorALabel(i).Location = New Point(160, 5 + x)
                cursorBLabel(i).Location = New Point(210, 5 + x)

                ' Min and max controls are hidden for Off strips because their offsets of 35 to 65
                ' px would fall outside a 30 px strip.
                If channelCombo(i).SelectedIndex = 0 Then
                    maxLabel(i).Visible = False
                    maxText(i).Visible = False
                    minLabel(i).Visible = False
                    minText(i).Visible = False
                Else
                    maxLabel(i).Visible = True
                    maxText(i).Visible = True
                    minLabel(i).Visible = True
                    minText(i).Visible = True
                End If
                maxLabel(i).Location = New Point(10, 36 + x)
                maxText(i).Location = New Point(40, 35 + x)

                minLabel(i).Location = New Point(10, 66 + x)
                minText(i).Location = New Point(40, 65 + x)

                currentValueLabel(i).Location = New Point(10, 95 + x)
            Next i

            cursorLabel(0).Location = New Point(154, 5)
            cursorLabel(1).Location = New Point(204, 5)
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Each tick stores one sample per strip at currentDataIndex. The index climbs to
        ' maxDataLength, so a full buffer holds maxDataLength + 1 slots. The tick that finds it at
        ' maxDataLength clears fillingBufferFlag, and from then on LoadGraphicsData scrolls.
        LoadGraphicsData(currentDataIndex)
        If currentDataIndex < maxDataLength Then
            currentDataIndex += 1
        Else
            fillingBufferFlag = False
        End If

        ' Refresh repaints at once, which rescales, redraws all strips and updates the cursor
        ' readouts.
        Me.Refresh()
    End Sub

    Private Sub DrawAnalogGraph(ByVal e As Graphics, ByVal index As Integer)
        Dim i As Integer

        ' Joins consecutive scaled points of one strip from slot 0 to indexEnd, so indexEnd 0
        ' draws nothing and indexEnd 150 draws 150 segments.
        For i = 0 To graphData.indexEnd - 1
            e.DrawLine(plotLinePen, graphData.xData(i, index), graphData.yData(i, index), graphData.xData(i + 1, index), graphData.yData(i + 1, index))
        Next i
    End Sub

    Private Sub LoadGraphicsData(ByVal index As Integer)
        Dim i, j, nChan, count As Integer
        Dim channel As Integer

        ' Once full, slots 1 to maxDataLength of each strip and of timeCounter move down one, slot
        ' 0 is dropped, and the new sample goes into slot maxDataLength. With maxDataLength 150,
        ' old slot 1 becomes slot 0 and the newest value lands in 150.
        If Not fillingBufferFlag Then
            ' xRaw is not shifted, so x positions stay fixed while the values scroll left.
            For i = 0 To maxDataLength - 1
                graphData.yRaw(i, 0) = graphData.yRaw(i + 1, 0)
                graphData.yRaw(i, 1) = graphData.yRaw(i + 1, 1)
                graphData.yRaw(i, 2) = graphData.yRaw(i + 1, 2)
                graphData.yRaw(i, 3) = graphData.yRaw(i + 1, 3)
                graphData.timeCounter(i) = graphData.timeCounter(i + 1)
            Next i
            index = maxDataLength
            graphData.timeCounter(index) = realTimeData.timeCounter
        Else
            ' While filling, each slot's x value is its own index, making xRaw the sequence 0, 1,
            ' 2 and so on, which ScalePlot spreads across xMin to xMax.
            graphData.xRaw(index) = index
            graphData.timeCounter(index) = realTimeData.timeCounter
        End If
        ' indexEnd marks the last valid slot for drawing and for the cursor readouts.
        graphData.indexEnd = index

        For j = 0 To 3
            channel = channelCombo(j).SelectedIndex     'get channel number
            ' Case numbers are the combo indices built in buildCombo; Off and any unknown index
            ' store 0.
            Select Case channel
                Case 0
                    graphData.yRaw(index, j) = 0
                Case 1
                    graphData.yRaw(index, j) = realTimeData.rpm.cal
                Case 2
                    graphData.yRaw(index, j) = realTimeData.tps.cal
                Case 3
                    graphData.yRaw(index, j) = realTimeData.map.cal
                Case 4
                    graphData.yRaw(index, j) = realTimeData.fuel.cal
                Case 5
                    graphData.yRaw(index, j) = realTimeData.ignition.cal
                Case 6
                    graphData.yRaw(index, j) = realTimeData.air.cal
                Case 7
                    graphData.yRaw(index, j) = realTimeData.water.cal
                Case 8
                    graphData.yRaw(index, j) = realTimeData.battery.cal
                Case 9
                    graphData.yRaw(index, j) = realTimeData.userAnalog(0).userValue
                Case 10
                    graphData.yRaw(index, j) = realTimeData.userAnalog(1).userValue
                Case 11
                    graphData.yRaw(index, j) = realTimeData.userAnalog(2).userValue
                Case 12
                    graphData.yRaw(index, j) = realTimeData.userAnalog(3).userValue
                Case 13
                    graphData.yRaw(index, j) = realTimeData.userAnalog(4).userValue
                Case 14
                    graphData.yRaw(index, j) = realTimeData.userAnalog(5).userValue
                Case 15
                    graphData.yRaw(index, j) = realTimeData.userAnalog(6).userValue
                Case 16
                    graphData.yRaw(index, j) = realTimeData.userAnalog(7).userValue
                Case 17
                    graphData.yRaw(index, j) = realTimeData.iacPosition
                Case 18
                    graphData.yRaw(index, j) = realTimeData.digitalInput(0)
                Case 19
                    graphData.yRaw(index, j) = realTimeData.digitalInput(1)
                Case 20
                    graphData.yRaw(index, j) = realTimeData.digitalInput(2)
                Case 21
                    graphData.yRaw(index, j) = realTimeData.digitalInput(3)
                Case 22
                    graphData.yRaw(index, j) = realTimeData.digitalInput(4)
                Case 23
                    graphData.yRaw(index, j) = realTimeData.digitalInput(5)
                Case 24
                    graphData.yRaw(index, j) = realTimeData.digitalInput(6)
                Case 25
                    graphData.yRaw(index, j) = realTimeData.digitalInputFrequency(0).userValue
                Case 26
                    graphData.yRaw(index, j) = realTimeData.digitalInputFrequency(1).userValue
                Case 27
                    graphData.yRaw(index, j) = realTimeData.digitalInputFrequency(2).userValue
                Case 28
                    graphData.yRaw(index, j) = realTimeData.digitalInputFrequency(3).userValue
                Case 29
                    graphData.yRaw(index, j) = realTimeData.lambda1.cal
                Case 30
                    graphData.yRaw(index, j) = realTimeData.lambda2.cal
                Case Else
                    graphData.yRaw(index, j) = 0
            End Select
            ' The value label shows the sample just stored, formatted and followed by the
            ' channel's unit.
            If channel = 0 Then
                currentValueLabel(j).Text = ""
            Else
                currentValueLabel(j).Text = graphData.yRaw(index, j).ToString(channelFormat(channel)) & " " & channelUnit(channel)
            End If
        Next j
    End Sub

    ''' <summary>
    ''' Refreshes only the live value labels from realTimeData, using the same channel mapping as
    ''' LoadGraphicsData; it leaves the plot buffers alone and does not depend on Timer1 running.
    ''' </summary>
    Public Sub updateRealTimeData()
        Dim channel As Integer         'get channel number
        Dim value As Single            'get index value
        Dim i As Integer
        For i = 0 To 3
            channel = channelCombo(i).SelectedIndex
            Select Case channel
                Case 0
                    value = 0
                Case 1
                    value = realTimeData.rpm.cal
                Case 2
                    value = realTimeData.tps.cal
                Case 3
                    value = realTimeData.map.cal
                Case 4
                    value = realTimeData.fuel.cal
                Case 5
                    value = realTimeData.ignition.cal
                Case 6
                    value = realTimeData.air.cal
                Case 7
                    value = realTimeData.water.cal
                Case 8
                    value = realTimeData.battery.cal
                Case 9
                    value = realTimeData.userAnalog(0).userValue
                Case 10
                    value = realTimeData.userAnalog(1).userValue
                Case 11
                    value = realTimeData.userAnalog(2).userValue
                Case 12
                    value = realTimeData.userAnalog(3).userValue
                Case 13
                    value = realTimeData.userAnalog(4).userValue
                Case 14
                    value = realTimeData.userAnalog(5).userValue
                Case 15
                    value = realTimeData.userAnalog(6).userValue
                Case 16
                    value = realTimeData.userAnalog(7).userValue
                Case 17
                    value = realTimeData.iacPosition
                Case 18
                    value = realTimeData.digitalInput(0)
                Case 19
                    value = realTimeData.digitalInput(1)
                Case 20
                    value = realTimeData.digitalInput(2)
                Case 21
                    value = realTimeData.digitalInput(3)
                Case 22
                    value = realTimeData.digitalInput(4)
                Case 23
                    value = realTimeData.digitalInput(5)
                Case 24
                    value = realTimeData.digitalInput(6)
                Case 25
                    value = realTimeData.digitalInputFrequency(0).userValue
                Case 26
                    value = realTimeData.digitalInputFrequency(1).userValue
                Case 27
                    value = realTimeData.digitalInputFrequency(2).userValue
                Case 28
                    value = realTimeData.digitalInputFrequency(3).userValue
                Case 29
                    value = realTimeData.lambda1.cal
                Case 30
                    value = realTimeData.lambda2.cal
                Case Else
                    value = 0
            End Select
            If channel > 0 Then
                currentValueLabel(i).Text = value.ToString(channelFormat(channel)) & " " & channelUnit(channel)
            Else
                currentValueLabel(i).Text = ""
            End If
        Next i
    End Sub

    Private Sub updateCursors()
        Dim A1, A2, B1, B2 As String
        Dim i, channel As Integer
        Dim foundAFlag As Boolean = False
        Dim foundBFlag As Boolean = False
        Dim deltaTime As Single
        Dim deltaX As Long

        ' For each live strip, a cursor readout shows the stored value at that cursor's slot, or
        ' stays blank while the slot lies beyond indexEnd and has not been filled yet.
        For i = 0 To 3
            channel = channelCombo(i).SelectedIndex
            If channel = 0 Then
                currentValueLabel(i).Text = ""
                cursorALabel(i).Text = ""
                cursorBLabel(i).Text = ""
            Else
                If graphData.indexEnd < graphData.cursorAIndex Then
                    cursorALabel(i).Text = ""
                Else
                    cursorALabel(i).Text = graphData.yRaw(graphData.cursorAIndex, i).ToString(channelFormat(channel))
                    foundAFlag = True
                End If
                If graphData.indexEnd < graphData.cursorBIndex Then
                    cursorBLabel(i).Text = ""
                Else
                    cursorBLabel(i).Text = graphData.yRaw(graphData.cursorBIndex, i).ToString(channelFormat(channel))
                    foundBFlag = True
                End If
            End If
        Next i
        ' The interval is shown only when some strip has readouts for both cursors. deltaX, the
        ' screen distance from A to B taken from column 0, decides which sign the time difference
        ' should have.
        If foundAFlag And foundBFlag Then
            deltaX = graphData.xData(graphData.cursorBIndex, 0) - graphData.xData(graphData.cursorAIndex, 0)
            deltaTime = (graphData.timeCounter(graphData.cursorBIndex) - graphData.timeCounter(graphData.cursorAIndex)) / 800 'time in seconds
            ' With B right of A, a negative counter difference means the counter wrapped: counters
            ' of 65000 at A and 200 at B give (200 - 65000) / 800 = -81, and adding 65535 / 800
            ' gives about 0.92 s.
            If deltaX > 0 Then
                If deltaTime < 0 Then deltaTime += UInt16.MaxValue / 800
            End If
            ' When B is left of A, a positive counter difference means the counter wrapped, so
            ' 81.92 s is subtracted. A negative one is shown as it is.
            If deltaX < 0 Then
                If deltaTime > 0 Then deltaTime -= UInt16.MaxValue / 800
            End If
            timeLabel.Text = "Interval A->B: " & deltaTime.ToString("F2")
        Else
            timeLabel.Text = ""
        End If
    End Sub

    Private Sub DrawGraph(ByVal e As Graphics)
        Dim x1, y1, y2 As Single
        Dim i, j As Integer
        Dim a As Single

        If setupFinishedFlag Then
            Me.SuspendLayout()                           '===================prevent redraw while scaling

            ' Scaling runs on every paint, so new samples, changed limits or a new layout take
            ' effect without a separate step.
            ScalePlot()

            ' Each strip gets a dashed top border; live strips also get dashed lines at one, two
            ' and three quarters of their height, i.e. at 25, 50 and 75 % of the min to max range.
            For i = 0 To 3
                e.DrawLine(plotGridPen, graphData.windowLeft(i), graphData.windowTop(i), graphData.windowLeft(i) + graphData.windowWidth(i), graphData.windowTop(i))
                If channelCombo(i).SelectedIndex <> 0 Then
                    a = graphData.windowTop(i) + graphData.windowHeight(i) / 4
                    e.DrawLine(plotGridPen1, graphData.windowLeft(i), a, graphData.windowLeft(i) + graphData.windowWidth(i), a)
                    a = graphData.windowTop(i) + graphData.windowHeight(i) / 2
                    e.DrawLine(plotGridPen1, graphData.windowLeft(i), a, graphData.windowLeft(i) + graphData.windowWidth(i), a)
                    a = graphData.windowTop(i) + graphData.windowHeight(i) * 3 / 4
                    e.DrawLine(plotGridPen1, graphData.windowLeft(i), a, graphData.windowLeft(i) + graphData.windowWidth(i), a)
                End If
            Next i
            ' A final border closes the bottom of the last strip.
            e.DrawLine(plotGridPen, graphData.windowLeft(3), graphData.windowTop(3) + graphData.windowHeight(3), graphData.windowLeft(3) + graphData.windowWidth(3), graphData.windowTop(3) + graphData.windowHeight(3))

            For i = 0 To 3
                If channelCombo(i).SelectedIndex <> 0 Then
                    DrawAnalogGraph(e, i)
                End If
            Next i

            'draw cursors
            If graphData.cursorAIndex <= graphData.indexMax Then
                ' While a cursor is dragged it follows the mouse x; otherwise it sits at the
                ' scaled x of its slot, read from column 0, which is valid because all strips
                ' share the same left edge and width.
                If moveCursorAFlag Then
                    x1 = mouseX
                Else
                    x1 = graphData.xData(graphData.cursorAIndex, 0)
                End If
                y1 = graphData.windowTop(0)
                y2 = graphData.windowTop(3) + graphData.windowHeight(3)
                e.DrawLine(cursorAPen, x1, y1, x1, y2)
                ' The drawn x is kept for hit-testing in PlotMouseDown and for snapping in
                ' AdjustCursor.
                cursorAx = x1
            End If
            If graphData.cursorBIndex <= graphData.indexMax Then
                If moveCursorBFlag Then
                    x1 = mouseX
                Else
                    x1 = graphData.xData(graphData.cursorBIndex, 0)
                End If
                y1 = graphData.windowTop(0)
                y2 = graphData.windowTop(3) + graphData.windowHeight(3)
                e.DrawLine(cursorBPen, x1, y1, x1, y2)
                cursorBx = x1
            End If

            Me.ResumeLayout()                           '===================enable redrawing
            ' Readouts are updated after drawing, so they reflect the cursor slots used in this
            ' paint.
            updateCursors()
        End If
    End Sub

    Private Sub ScalePlot()
        Dim i As Integer
        Dim j As Integer
        Dim channel As Integer
        Dim channel1 As Byte

        For i = 0 To 3
            ' Equal limits would make the y scale divide by zero, so the min is pushed one unit
            ' below the max and its box is updated.
            If graphData.yMin(i) = graphData.yMax(i) Then
                graphData.yMin(i) = graphData.yMax(i) - 1
                minText(i).Text = graphData.yMin(i)
                minText(i).Text = graphData.yMin(i).ToString(channelFormat(channelCombo(i).SelectedIndex))
            End If
        Next i

        ' Linear map from data to pixels. windowLeft 250, windowWidth 750, xMin 0, xMax 150 and
        ' xRaw 75 give x = 250 + 75 * 750 / 150 = 625. Y is flipped because screen y grows
        ' downwards: top 35, height 150, limits 0 to 100 and value 25 give 35 + 150 - 37.5 =
        ' 147.5.
        For j = 0 To UBound(graphData.yRaw, 2)
            ' All slots up to indexMax are scaled, including ones not yet filled, because
            ' AdjustCursor and the cursor drawing read any slot in that range.
            For i = 0 To graphData.indexMax
                graphData.xData(i, j) = graphData.windowLeft(j) + (graphData.xRaw(i) - graphData.xMin) * graphData.windowWidth(j) / (graphData.xMax - graphData.xMin)
                graphData.yData(i, j) = graphData.windowTop(j) + graphData.windowHeight(j) - (graphData.windowHeight(j) * (graphData.yRaw(i, j) - graphData.yMin(j)) / (graphData.yMax(j) - graphData.yMin(j)))
            Next i
        Next j
    End Sub

    Private Sub maxTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFinishedFlag Then
            Dim channel As Integer
            Dim chan As Integer
            Dim value As Single
            Dim myTextBox As MyTextBox = sender

            channel = myTextBox.Tag
            ' The box text is converted to Single. A value not above the current min is rejected
            ' with a message and the previous max is written back; with min 0, typing -5 restores
            ' the old max.
            value = maxText(channel).Text
            If value > graphData.yMin(channel) Then
                graphData.yMax(channel) = value
            Else
                frmMain.myMsgBox("Max must be greater that Min!", myMsgBoxType.Ok)
                value = graphData.yMax(channel)
            End If
            chan = channelCombo(channel).SelectedIndex
            maxText(channel).myFormat = channelFormat(chan)
            maxText(channel).Text = value.ToString(channelFormat(chan))
            ' The repaint rescales the strip with the new limit.
            Me.Refresh()
        End If
    End Sub

    Private Sub minTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFinishedFlag Then
            Dim value As Single
            Dim channel As Integer
            Dim chan As Integer
            Dim myTextBox As MyTextBox = sender

            channel = myTextBox.Tag
            ' Mirrors maxTextLostFocus: the new min must stay below the current max, or the
            ' previous min is restored.
            value = minText(channel).Text
            If value < graphData.yMax(channel) Then
                graphData.yMin(channel) = value
            Else
                frmMain.myMsgBox("Min must be less that Max!", myMsgBoxType.Ok)
                value = graphData.yMin(channel)
            End If
            chan = channelCombo(channel).SelectedIndex
            minText(channel).myFormat = channelFormat(chan)
            minText(channel).Text = value.ToString(channelFormat(chan))
            Me.Refresh()
        End If
    End Sub

    Private Sub PlotMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        mouseDownFlag = True

        'Determine cursor was clicked
        If System.Math.Abs(e.X - cursorAx) < 5 Then
            moveCursorAFlag = True
        ElseIf System.Math.Abs(e.X - cursorBx) < 5 Then
            moveCursorBFlag = True
        End If
    End Sub

    Private Sub PlotMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        ' Only mouseX is tracked here; DrawGraph draws the grabbed cursor at that x on the forced
        ' repaint.
        If (moveCursorAFlag Or moveCursorBFlag) Then 'Move the cursor
            mouseX = e.X
            Me.Refresh()
        End If
    End Sub

    Private Sub PlotMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        mouseDownFlag = False
        ' On release, the dropped x is snapped to a sample slot by AdjustCursor.
        If (moveCursorAFlag) Then
            moveCursorAFlag = False
            AdjustCursor(0)
        End If
        If (moveCursorBFlag) Then
            moveCursorBFlag = False
            AdjustCursor(1)
        End If
    End Sub

    Private Sub AdjustCursor(ByVal index As Integer)
        Dim foundFlag As Boolean
        Dim i As Integer, j As Integer
        Dim a, b, c As Single
        Dim x As Single
        Select Case index
            Case 0
                x = cursorAx
            Case 1
                x = cursorBx
            Case Else
                x = 0
                MsgBox("Unknown Cursor")
        End Select
        i = 0
        foundFlag = False
        ' Linear scan for the pair of neighbouring scaled x values that brackets the cursor x,
        ' using column 0 as DrawGraph does.
        Do While i < graphData.indexMax And Not foundFlag
            If x >= graphData.xData(i, 0) And x < graphData.xData(i + 1, 0) Then
                foundFlag = True
                j = i
            End If
            i += 1
        Loop

        If foundFlag Then
            'This code will find the closest data point
            a = System.Math.Abs(x - graphData.xData(j, 0))
            b = System.Math.Abs(x - graphData.xData(j + 1, 0))
            If a > b Then j += 1

            Select Case index
                Case 0
                    graphData.cursorAIndex = j
                    Me.Refresh()
                Case 1
                    graphData.cursorBIndex = j
                    Me.Refresh()
            End Select
        Else  'this is when cursor is outside of sampled data
            Select Case index
                Case 0
                    ' A drop left of the first point or right of the last sends the cursor to
                    ' indexEnd, the newest filled slot.
                    graphData.cursorAIndex = graphData.indexEnd
                    Me.Refresh()
                Case 1
                    graphData.cursorBIndex = graphData.indexEnd
                    Me.Refresh()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Steps the chosen cursor by x slots and clamps it to 0 to indexMax, so key presses can never
    ''' move it past either end of the buffer.
    ''' </summary>
    Private Sub moveCursors(ByVal x As Integer, ByVal flag As Boolean)
        If flag Then  'true means cursor B
            graphData.cursorBIndex += x
            If graphData.cursorBIndex < 0 Then graphData.cursorBIndex = 0
            If graphData.cursorBIndex > graphData.indexMax Then graphData.cursorBIndex = graphData.indexMax
        Else
            graphData.cursorAIndex += x
            If graphData.cursorAIndex < 0 Then graphData.cursorAIndex = 0
            If graphData.cursorAIndex > graphData.indexMax Then graphData.cursorAIndex = graphData.indexMax
        End If
    End Sub

    Public Function NotInUse(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Dim consumed As Boolean = True
        Dim ctrl As Boolean = True
        Dim key As Long
        ' Holding Ctrl makes moveCursors step cursor B; otherwise cursor A moves.
        If (keyData And Keys.Control) > 0 Then
            ctrl = True
        Else
            ctrl = False
        End If
        ' Masking with KeyCode drops the modifier bits, so Ctrl+Left still matches Keys.Left.
        key = keyData And Keys.KeyCode
        Select Case key
            Case Keys.Left
                consumed = True
                moveCursors(-1, ctrl)
            Case Keys.Right
                moveCursors(1, ctrl)
                consumed = True
            Case Else
                consumed = False
        End Select

        ' After a cursor step, the readouts and the plot are refreshed immediately.
        If consumed Then
            updateCursors()
            Me.Refresh()
        End If

        ' The key is always passed on to the base ProcessCmdKey and its result returned, whether
        ' or not a cursor moved.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
