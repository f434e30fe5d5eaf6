''' <summary>
''' Shows an injector diagnostic window: a left panel holds eight fire buttons and, when
''' peak-and-hold is enabled, three columns of eight text boxes tied to engineData's peak-and-hold
''' delay, duty and flyback arrays, while the rest of the client area plots a captured current
''' trace. SetupWindow builds the controls once, then calls updateValues, setupEnables and moveFrame
''' to sync values, enables and layout. A fire button triggers one injector through frmEthernet;
''' getTheData and fixArray turn the reply into injectorCurrent/injectorTime, LoadGraphicsData
''' converts the samples, and reDrawGraph runs FindMaxMin then ScalePlot before the Paint handler
''' draws from graphData. Edits are written back on LostFocus or CheckBox1 change, Timer1 keeps the
''' fire buttons off for a second after a capture, and Timer2 polls frmEthernet.ReadPeakAndHoldShort
''' every five seconds while adaptive mode is on.
''' </summary>
Public Class frmPeakAndHold
    Inherits System.Windows.Forms.Form

    Dim plotLinePen As New Pen(Color.Yellow, 1)
    Dim boundsLinePen As New Pen(Color.Gray, 1)
    Dim gridLinePen As New Pen(Color.White, 1)
    Dim borderLinePen As New Pen(Color.White, 1)
    Dim targetBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.Gray, Color.Black)
    ''' <summary>
    ''' Index into saveWindow for this form's stored position and state; the same number is written
    ''' to windowWithFocus when the form is activated.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True until SetupButtons has created the dynamic controls; moveFrame, reDrawGraph,
    ''' DrawAnalogGraph, the Resize handler and CheckBox1_CheckedChanged do nothing while it is
    ''' True.
    ''' </summary>
    Dim setupFlag As Boolean = True
    Public injectorButton(7) As Button
    Public myFrame(3) As MyFrameBox
    Public myLabel(3) As Label
    ''' <summary>
    ''' Boxes 0-7 hold delay, 8-15 duty and 16-23 flyback, one per injector; each box's Tag holds
    ''' its index so the LostFocus handler can route the value.
    ''' </summary>
    Public controlText(23) As MyTextBox
    Dim graphData As graphType
    Dim myBackgroundColor As Color
    ''' <summary>
    ''' Capture buffers of 2001 samples; fixArray sets them back to full size before each decode and
    ''' then trims them to the samples actually received.
    ''' </summary>
    Dim injectorCurrent(2000) As UShort
    Dim injectorTime(2000) As UShort
    Public axisLabel(8) As Label
    Public titleLabel As Label
    Public targetLabel(1) As Label
    ''' <summary>
    ''' Set True at the start of each fire and cleared only after a capture decodes into at least
    ''' one sample; while True, Paint hides the title and draws no graph.
    ''' </summary>
    Dim badDataFlag As Boolean = True
    ''' <summary>
    ''' One-based injector number shown in the graph title.
    ''' </summary>
    Dim currentInjector As Byte

    ''' <summary>
    ''' Raw arrays hold data units (time counts and amps); the matching screen arrays hold pixel
    ''' coordinates computed by ScalePlot. indexMin and indexMax choose the plotted span, and the
    ''' window fields give the plot rectangle in client coordinates.
    ''' </summary>
    Public Structure graphType
        Dim frameWidth As Single
        Dim xRaw() As Single
        Dim yRaw() As Single
        Dim xScreen() As Single
        Dim yScreen() As Single
        Dim yScreenCurrentLimits() As Single
        Dim yRawCurrentLimits() As Single
        Dim yScreenGridLines() As Single
        Dim yRawGridLines() As Single
        Dim indexMin As Integer
        Dim indexMax As Integer
        Dim xMin As Single
        Dim xMax As Single
        Dim yMin As Single
        Dim yMax As Single
        Dim windowLeft As Integer
        Dim windowTop As Integer
        Dim windowHeight As Integer
        Dim windowWidth As Integer
    End Structure

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 35
        Me.Text = "Injector Diagnostics"

        ' Keeps the form's default colour so Panel1 and the fire buttons can still use it after
        ' the form itself turns black for the graph.
        myBackgroundColor = Me.BackColor
        Me.BackColor = Color.Black

        ' Preallocates the graph arrays so FindMaxMin and ScalePlot have something to work on
        ' before the first capture; LoadGraphicsData resizes the raw and screen arrays to the
        ' capture length.
        ReDim graphData.yScreenCurrentLimits(3)
        ReDim graphData.yRawCurrentLimits(3)
        ReDim graphData.yScreenGridLines(7)
        ReDim graphData.yRawGridLines(7)
        ReDim graphData.xRaw(10)
        ReDim graphData.yRaw(10)
        ReDim graphData.xScreen(10)
        ReDim graphData.yScreen(10)
        boundsLinePen.DashStyle = Drawing2D.DashStyle.Dot
        gridLinePen.DashStyle = Drawing2D.DashStyle.DashDot

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 35
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    ' HANDLES WINDOW CLOSING
    Private Sub frmFormClosing(ByVal sender As System.Object, _
    ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Only a close by the user marks the window as not open in saveWindow; the window state is
        ' stored for every close reason.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' When the flag is set, the close is cancelled and the form hidden, so the same instance
        ' and its controls survive; setupFlag stays False and the controls are not rebuilt when
        ' SetupWindow runs again.
        If overrideDisposeFlag = True Then       ' THIS FLAG IS SET TO FALSE WHEN MAIN FRM IS UNLOADED
            e.Cancel = True
            Me.Visible = False  ' Setting to invisible allows the save of the window positions
        Else
        End If

    End Sub                               'frmFormClosing Handles MyBase.FormClosing

    Sub SetupWindow()
        Dim loopindex As Integer
        saveWindow(windowNumber).open = True
        'SETS UP THE FORM SIZE AND LOCATION
        If Not (Me.WindowState = FormWindowState.Maximized Or Me.WindowState = FormWindowState.Minimized) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState

        ' Dynamic controls are built on the first call only, with layout suspended during the bulk
        ' add.
        If setupFlag = True Then
            Me.SuspendLayout()
            SetupButtons()
            setupFlag = False
            Me.ResumeLayout()
        End If
        ' Order matters: updateValues fills the boxes, setupEnables sets the frame visibility that
        ' moveFrame reads to size Panel1, and setupFlag was already cleared so moveFrame is not
        ' skipped.
        Me.Visible = True
        updateValues()
        setupEnables()
        moveFrame()

        Me.Refresh()

    End Sub

    Public Sub SaveFormPosition()

        ' Bounds are stored only in the normal state, so a maximized or minimized size never
        ' replaces the restore bounds.
        If Not (Me.WindowState = FormWindowState.Maximized Or Me.WindowState = FormWindowState.Minimized) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frmPeakAndHold_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        DrawAnalogGraph(e.Graphics)
    End Sub

    Private Sub frmPeakAndHold_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If setupFlag = False Then
            moveFrame()
        End If
    End Sub

    ''' <summary>
    ''' Saving and rescaling happen once, when the drag ends, rather than on every Resize; ScalePlot
    ''' then uses the Panel1 width that moveFrame set during the resize.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        reDrawGraph()
    End Sub

    ''' <summary>
    ''' Creates the frames, labels, fire buttons and text boxes, wires their handlers and loads
    ''' their values; runs once from SetupWindow while setupFlag is still True.
    ''' </summary>
    Private Sub SetupButtons()

        Dim i As Integer
        Dim yBase As Integer
        Dim ySpacing As Integer
        Dim jFrame As Integer
        Dim jControl As Integer
        Dim index As Integer
        Dim j As Integer
        Dim tmpMinMax As MyTextBox


        CheckBox1.Text = "Enable Adaptive Mode"
        CheckBox1.Location = New Point(10, 10)

        'Setup the frames
        For jFrame = 0 To 3
            myFrame(jFrame) = New MyFrameBox
            Panel1.Controls.Add(myFrame(jFrame))
            myFrame(jFrame).Width = 80
            myFrame(jFrame).Height = 320
            myFrame(jFrame).Font = New Font("Arial", fontSize8, FontStyle.Regular)

            'Setup the lables for the frames
            myLabel(jFrame) = New Label
            myFrame(jFrame).Controls.Add(myLabel(jFrame))
            myLabel(jFrame).AutoSize = True
            myLabel(jFrame).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Next jFrame

        'Setup the labels for the axis
        For index = 0 To UBound(axisLabel)
            axisLabel(index) = New Label
            Me.Controls.Add(axisLabel(index))
            axisLabel(index).AutoSize = True
            ' Placeholder text; label i is later placed beside the grid line at value i, and
            ' LoadGraphicsData sets those lines to 0 through 7.
            axisLabel(index).Text = index
            axisLabel(index).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            axisLabel(index).ForeColor = Color.White
        Next index

        'Setup the main title label
        titleLabel = New Label
        Me.Controls.Add(titleLabel)
        titleLabel.AutoSize = True
        titleLabel.Text = "Injector Current (Amps)"
        titleLabel.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        titleLabel.ForeColor = Color.Yellow

        'Setup the lables for the graph
        For index = 0 To UBound(targetLabel)
            targetLabel(index) = New Label
            Me.Controls.Add(targetLabel(index))
            With targetLabel(index)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .ForeColor = Color.White
            End With
        Next index
        targetLabel(0).Text = "Target Peak Current"
        targetLabel(1).Text = "Target Hold Current"

        'Setup the labels for the frames
        myFrame(0).Text = "Fire Injector "
        myLabel(0).Text = ""
        myFrame(1).Text = "Peak"
        myLabel(1).Text = "Factor"
        myFrame(2).Text = "Hold"
        myLabel(2).Text = "Factor"
        myFrame(3).Text = "Shape"
        myLabel(3).Text = "Factor"

        'Move the frames
        myFrame(0).Location = New Point(10, 40)
        ' Frames are 80 wide with a 10-pixel gap, giving left edges of 10, 100, 190 and 280.
        myFrame(1).Location = New Point(myFrame(0).Left + myFrame(0).Width + 10, 40)
        myFrame(2).Location = New Point(myFrame(1).Left + myFrame(1).Width + 10, 40)
        myFrame(3).Location = New Point(myFrame(2).Left + myFrame(2).Width + 10, 40)

        'Move the frame labels
        myLabel(0).Location = New Point(5, 15)
        myLabel(1).Location = New Point(5, 15)
        myLabel(2).Location = New Point(5, 15)
        myLabel(3).Location = New Point(5, 15)

        ' Row i sits at y = 40 + 35*i, so #1 is at 40 and #8 at 285; a 30-high button there ends
        ' at 315, inside the 320-high frame.
        yBase = 35
        ySpacing = 40

        'Create the injector buttons
        For i = 0 To 7

            injectorButton(i) = New Button
            With injectorButton(i)

                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Text = "#" & i + 1
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(15, ySpacing + yBase * i)
                .Width = 50
                .Height = 30
                ' Zero-based injector index, read back by injectorButtonClick.
                .Tag = i
                .BackColor = myBackgroundColor

            End With
            myFrame(0).Controls.Add(injectorButton(i))
            AddHandler injectorButton(i).Click, AddressOf injectorButtonClick

        Next i

        ' Delay boxes use limits 50 to 800 with a starting value of 100; the updateValues call at
        ' the end of this routine overwrites the value.
        For jControl = 0 To 7
            controlText(jControl) = New MyTextBox
            With controlText(jControl)
                .myMinValue = 50
                .myMaxValue = 800
                .myValue = 100
                .myFormat = "F0"
                .Location = New Point(15, ySpacing + yBase * jControl)
                .Width = 50
                .Tag = jControl
                .TextAlign = HorizontalAlignment.Center
            End With
            myFrame(1).Controls.Add(controlText(jControl))
        Next jControl

        ' Duty boxes use limits 10 to 254 with a starting value of 128.
        For jControl = 8 To 15
            controlText(jControl) = New MyTextBox
            With controlText(jControl)
                .myMinValue = 10
                .myMaxValue = 254
                .myValue = 128
                .myFormat = "F0"
                .Location = New Point(15, ySpacing + yBase * (jControl - 8))
                .Width = 50
                .Tag = jControl
                .TextAlign = HorizontalAlignment.Center
            End With
            myFrame(2).Controls.Add(controlText(jControl))
        Next jControl

        ' Flyback boxes use limits 20 to 2000 with a starting value of 40.
        For jControl = 16 To 23

            controlText(jControl) = New MyTextBox
            With controlText(jControl)
                .myMinValue = 20
                .myMaxValue = 2000
                .myValue = 40
                .myFormat = "F0"
                .Location = New Point(15, ySpacing + yBase * (jControl - 16))
                .Width = 50
                .Tag = jControl
                .TextAlign = HorizontalAlignment.Center
            End With
            myFrame(3).Controls.Add(controlText(jControl))
        Next jControl

        'Add event handlers
        For j = 0 To 23
            AddHandler controlText(j).LostFocus, AddressOf controlTextLostFocus
        Next

        'Update the data
        updateValues()

        Dim tmpHelp As MyHelpProvider = frmMain.myHelp
        tmpHelp.SetHelpString(Me, 8000)
        tmpHelp = Nothing

    End Sub

    Public Sub updateValues()
        Dim index As Integer


        ' Any nonzero value counts as enabled.
        If engineData.peakAndHoldAdaptiveEnable = 0 Then
            CheckBox1.Checked = False
        Else
            CheckBox1.Checked = True
        End If

        ' Loop index i feeds boxes i, i+8 and i+16; for example injector #3 uses boxes 2, 10 and
        ' 18. Text is rebuilt from myValue with "F0", i.e. no decimals.
        For index = 0 To 7
            controlText(index).myValue = engineData.peakAndHoldDelay(index)
            controlText(index).Text = controlText(index).myValue.ToString(controlText(index).myFormat)
            controlText(index + 8).myValue = engineData.peakAndHoldDuty(index)
            controlText(index + 8).Text = controlText(index + 8).myValue.ToString(controlText(index + 8).myFormat)
            controlText(index + 16).myValue = engineData.peakAndHoldFlyback(index)
            controlText(index + 16).Text = controlText(index + 16).myValue.ToString(controlText(index + 16).myFormat)
        Next index

    End Sub

    ''' <summary>
    ''' Lays out Panel1 at the left of the client area at full height; the graph's left edge is
    ''' derived from Panel1's width in ScalePlot.
    ''' </summary>
    Public Sub moveFrame()

        If setupFlag = False Then

            'Set the panel position and size
            Panel1.Location = New Point(0, 0)
            Panel1.Height = Me.ClientSize.Height
            Panel1.BackColor = myBackgroundColor

            ' myFrame(3).Visible comes from setupEnables, so setupEnables must run first. With all
            ' frames shown, the width is 50 + 30 + 300 = 380, enough for the last frame ending at
            ' 360; otherwise only the fire column is shown, 80 + 20 = 100 wide.
            If myFrame(3).Visible = True Then
                Panel1.Width = injectorButton(0).Width + 30 + 300
                myFrame(0).Location = New Point(10, 40)
                myFrame(1).Location = New Point(myFrame(0).Left + myFrame(0).Width + 10, 40)
                myFrame(2).Location = New Point(myFrame(1).Left + myFrame(1).Width + 10, 40)
                myFrame(3).Location = New Point(myFrame(2).Left + myFrame(2).Width + 10, 40)
            Else
                myFrame(0).Location = New Point(10, 10)
                Panel1.Width = myFrame(0).Width + 20
            End If

            Panel1.Visible = True
            Me.Refresh()

        End If

    End Sub

    ''' <summary>
    ''' Copies an edited box back into engineData and sends it to the ECU only when the value
    ''' changed, so tabbing through boxes sends nothing.
    ''' </summary>
    Private Sub controlTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As String
        Dim myTag As Integer
        Dim myValue As UInt16
        Dim myWriteIndex As Integer

        myIndex = CType(sender, MyTextBox).Tag
        ' Convert.ToUInt16 rounds to the nearest integer, ties to even, and throws
        ' OverflowException for values outside 0 to 65535.
        myValue = Convert.ToUInt16(controlText(myIndex).SingleValue)

        ' Tag ranges: below 8 is delay, 8-15 is duty at Tag-8, and 16-23 is flyback at Tag-16; for
        ' example Tag 13 updates peakAndHoldDuty(5).
        If myIndex < 8 Then
            If myValue <> engineData.peakAndHoldDelay(myIndex) Then
                engineData.peakAndHoldDelay(myIndex) = myValue
                frmEthernet.WritePeakAndHold()
            End If
        ElseIf myIndex < 16 Then
            myWriteIndex = myIndex - 8
            If myValue <> engineData.peakAndHoldDuty(myWriteIndex) Then
                engineData.peakAndHoldDuty(myWriteIndex) = myValue
                frmEthernet.WritePeakAndHold()
            End If
        Else
            myWriteIndex = myIndex - 16
            If myValue <> engineData.peakAndHoldFlyback(myWriteIndex) Then
                engineData.peakAndHoldFlyback(myWriteIndex) = myValue
                frmEthernet.WritePeakAndHold()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fires one injector in diagnostic mode and captures its current trace; nothing happens when
    ''' ecuOnline is False.
    ''' </summary>
    Private Sub injectorButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myIndex As String
        Dim index As Integer
        Dim success As Boolean
        Dim timerEnableFlag As Boolean

        myIndex = CType(sender, Button).Tag
        ' Tag 2 becomes injector 3 in the title.
        currentInjector = myIndex + 1
        ' Set before the capture so a failed capture leaves the graph hidden.
        badDataFlag = True

        If ecuOnline = True Then

            'Set the diagnostic fire information
            timerEnableFlag = frmMain.Timer1.Enabled
            frmMain.Timer1.Enabled = False

            ' The buttons stay disabled after this handler returns; Timer1 keeps them off until
            ' its tick calls setupEnables.
            For index = 0 To UBound(injectorButton)
                injectorButton(index).Enabled = False
            Next index

            diagnosticFireCoil = 0
            diagnosticFireInjector = 0
            diagnosticFireDigital1 = 0
            diagnosticFireDigital2 = 0
            ' One bit per injector: Tag 0 gives 1, Tag 2 gives 4 and Tag 7 gives 128, with every
            ' other diagnostic output cleared above.
            diagnosticFireInjector = 2 ^ myIndex      ' ORs the injector to fire

            frmMain.Cursor = Cursors.WaitCursor
            frmEthernet.StopDiagnostics()
            frmMain.Delay(1)
            frmEthernet.WriteDiagnosticOutputs()
            frmMain.Delay(2)

            'Returns true if we find the trigger
            success = getTheData()
            ' fixArray runs only after getTheData succeeds; if the first record is already the end
            ' marker, the arrays end with UBound -1 and the capture counts as failed.
            If success = True Then
                fixArray()
                success = UBound(injectorCurrent) >= 0
            End If
            If success = True Then
                badDataFlag = False
                LoadGraphicsData()
                ' Plots the whole capture.
                graphData.indexMin = 0
                graphData.indexMax = UBound(graphData.xRaw)
                reDrawGraph()
            Else
                frmMain.myMsgBox("Data Error (click)!", MyMsgBoxType.Ok)

            End If

            ' Restarted in both branches; the wait cursor set above stays until Timer1_Tick resets
            ' it.
            Timer1.Interval = 1000
            Timer1.Enabled = True
            frmMain.Timer1.Enabled = timerEnableFlag
        Else
        End If
    End Sub                             'injectorButtonClick

    ''' <summary>
    ''' For each of five blocks, asks frmEthernet.GetDiagnostics with axisCount 0 through 7 until
    ''' one call succeeds. If all eight fail, the result becomes False and the While condition skips
    ''' the remaining blocks; for example, a success at block 0 followed by eight failures at block
    ''' 1 returns False and requests nothing for blocks 2 to 4.
    ''' </summary>
    Private Function getTheData() As Boolean
        Dim dataIndex As Integer
        Dim axisIndex As Integer ' Index from 0 to 7
        Dim success As Boolean

        Dim receivedOK As Boolean
        Dim axisCount As Byte
        getTheData = True

        For dataIndex = 0 To 4     ' Collects 5 sets of 8 data points
            axisCount = 0          ' The axis index
            success = False

            While getTheData = True And success = False
                receivedOK = frmEthernet.GetDiagnostics(dataIndex, axisCount)
                If receivedOK = True Then
                    success = True
                Else
                    axisCount = axisCount + 1
                    If axisCount = 8 Then
                        getTheData = False
                        success = True
                    End If
                End If
            End While

        Next dataIndex

    End Function                            'getTheData()

    ''' <summary>
    ''' One-shot: the timer is disabled before setupEnables so that routine sees Timer1 off and can
    ''' re-enable the fire buttons, subject to the rpm check.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Timer1.Enabled = False
        setupEnables()
        frmMain.Cursor = Cursors.Default
    End Sub

    Private Sub myTrackBarValueChanged(ByVal sender As System.Object, _
    ByVal e As System.EventArgs)

        Dim myTag As String

        myTag = CType(sender, TrackBar).Tag

        If setupFlag = False Then
        End If

    End Sub

    ''' <summary>
    ''' Fills graphData from the capture. Raw current becomes raw/256*4/88, so a raw 5632 gives
    ''' 22*4/88 = 1.0; time samples are copied unchanged.
    ''' </summary>
    Private Sub LoadGraphicsData()
        Dim i As Integer

        ReDim graphData.yScreenCurrentLimits(3)
        ReDim graphData.yRawCurrentLimits(3)
        ReDim graphData.xRaw(UBound(injectorCurrent))
        ReDim graphData.yRaw(UBound(injectorCurrent))
        ReDim graphData.xScreen(UBound(injectorCurrent))
        ReDim graphData.yScreen(UBound(injectorCurrent))

        For i = 0 To UBound(graphData.xRaw)

            graphData.yRaw(i) = (injectorCurrent(i) / 256.0 * 4 / 88)
            graphData.xRaw(i) = injectorTime(i)
        Next i

        ' Four target lines: peakCurrent 40 gives 4.0 and 3.75 (a band just below peak), and
        ' holdCurrent 10 gives 1.0 and 1.25 (a band just above hold).
        graphData.yRawCurrentLimits(0) = engineData.peakCurrent / 10
        graphData.yRawCurrentLimits(1) = (engineData.peakCurrent - 2.5) / 10
        graphData.yRawCurrentLimits(2) = engineData.holdCurrent / 10
        graphData.yRawCurrentLimits(3) = (engineData.holdCurrent + 2.5) / 10

        ' Grid lines sit at the whole values 0 through 7.
        For i = 0 To UBound(graphData.yRawGridLines)
            graphData.yRawGridLines(i) = i
        Next i

    End Sub

    ''' <summary>
    ''' Decodes triggerDiagnosticsTmpArray into injectorCurrent and injectorTime, stopping at the
    ''' first record whose time is 65535; that record and all later ones are ignored, and j counts
    ''' the samples kept.
    ''' </summary>
    Sub fixArray()

        Dim j As Integer = 0
        Dim i As Integer
        Dim myCurrent As UInt16
        Dim myTime As UInt16
        Dim done As Boolean

        done = True
        ' Restores the full size because the previous capture's trim shrank the arrays, and the
        ' loop bound below is taken from their size.
        ReDim injectorCurrent(2000)
        ReDim injectorTime(2000)

        ' Each record in triggerDiagnosticsTmpArray is 4 bytes: current high and low byte, then
        ' time high and low byte. For example, bytes 1, 128 give a current of 1*256+128 = 384. The
        ' loop bound follows the size of injectorCurrent, which is set back to the full 2001
        ' samples above before each capture is read.
        For i = 0 To UBound(injectorCurrent) * 4 Step 4

            If done = True Then

                myCurrent = _
                 CType( _
                 triggerDiagnosticsTmpArray(i) * 256 + _
                 triggerDiagnosticsTmpArray(i + 1), _
                 UInt16)
                myTime = _
                 CType( _
                 triggerDiagnosticsTmpArray(i + 2) * 256 + _
                 triggerDiagnosticsTmpArray(i + 3), _
                 UInt16)

                If myTime <> 65535 Then
                    injectorCurrent(j) = myCurrent
                    injectorTime(j) = myTime
                    j = j + 1
                Else
                    done = False
                End If

            End If
        Next

        ' Without a 65535 record the arrays keep all 2001 decoded samples; with one, they are
        ' trimmed to j, and j = 0 leaves an empty array.
        If done = False Then
            ReDim Preserve injectorCurrent(j - 1)
            ReDim Preserve injectorTime(j - 1)
        End If

    End Sub

    ''' <summary>
    ''' Finds the data range over indexMin..indexMax; the loop seeds the x range from both end
    ''' samples, then scans the rest.
    ''' </summary>
    Private Sub FindMaxMin()
        Dim i As Integer
        Dim index As Integer

        graphData.xMin = graphData.xRaw(graphData.indexMin)
        graphData.xMax = graphData.xRaw(graphData.indexMax)

        For i = graphData.indexMin To graphData.indexMax - 1

            If graphData.xRaw(i) > graphData.xMax Then
                graphData.xMax = graphData.xRaw(i)
            End If
            If graphData.xRaw(i) < graphData.xMin Then
                graphData.xMin = graphData.xRaw(i)
            End If

        Next i
        ' Equal x limits are widened by 1 so ScalePlot never divides by a zero x span.
        If graphData.xMin = graphData.xMax Then
            graphData.xMax = graphData.xMin + 1
        End If

        graphData.yMax = graphData.yRaw(graphData.indexMin)
        graphData.yMin = graphData.yMax
        For i = graphData.indexMin To graphData.indexMax

            If graphData.yRaw(i) > graphData.yMax Then
                graphData.yMax = graphData.yRaw(i)
            End If
            If graphData.yRaw(i) < graphData.yMin Then
                graphData.yMin = graphData.yRaw(i)
            End If
        Next i

        'This makes sure the graph always shows the bounds
        If engineData.peakAndHoldEnable > 0 Then
            If graphData.yMin > 0.0 Then graphData.yMin = 0.0
            If graphData.yMax < graphData.yRawCurrentLimits(0) Then graphData.yMax = graphData.yRawCurrentLimits(0)
        End If

        ' Rounds outward to whole numbers so the integer grid lines line up with the edges; for
        ' example 0.3..3.6 becomes 0..4.
        graphData.yMax = Math.Ceiling(graphData.yMax)
        graphData.yMin = Math.Floor(graphData.yMin)

    End Sub

    ''' <summary>
    ''' Maps raw samples, target lines and grid lines into the plot rectangle; x grows rightward
    ''' from windowLeft and y is inverted so larger values sit higher.
    ''' </summary>
    Private Sub ScalePlot()
        Dim jPoint As Integer
        Dim index As Integer

        ' The rectangle starts 10 pixels right of Panel1 and 20 below its top, with a 30-pixel
        ' right margin and a 10-pixel bottom margin; with Panel1 at 0 and 380 wide, windowLeft is
        ' 390.
        graphData.windowLeft = Panel1.Left + Panel1.Width + 10
        graphData.windowTop = Panel1.Top + 20
        graphData.windowWidth = Me.ClientSize.Width - graphData.windowLeft - 30
        graphData.windowHeight = Me.ClientSize.Height - 10 - graphData.windowTop

        For jPoint = graphData.indexMin To graphData.indexMax

            ' Example: windowLeft 390, width 500, x range 0..1000 and xRaw 250 give 390 +
            ' 250*500/1000 = 515.
            graphData.xScreen(jPoint) = graphData.windowLeft + (graphData.xRaw(jPoint) - graphData.xMin) * _
            graphData.windowWidth / (graphData.xMax - graphData.xMin)

            ' Example: windowTop 20, height 400, y range 0..8 and yRaw 2 give 420 - 400*2/8 = 320.
            graphData.yScreen(jPoint) = (graphData.windowTop + graphData.windowHeight) - graphData.windowHeight * _
            (graphData.yRaw(jPoint) - graphData.yMin) / (graphData.yMax - graphData.yMin)

        Next

        For index = 0 To 3
            graphData.yScreenCurrentLimits(index) = (graphData.windowTop + graphData.windowHeight) - graphData.windowHeight * _
            (graphData.yRawCurrentLimits(index) - graphData.yMin) / (graphData.yMax - graphData.yMin)
        Next index

        For index = 0 To UBound(graphData.yScreenGridLines)
            graphData.yScreenGridLines(index) = (graphData.windowTop + graphData.windowHeight) - graphData.windowHeight * _
            (graphData.yRawGridLines(index) - graphData.yMin) / (graphData.yMax - graphData.yMin)
        Next index

    End Sub

    ''' <summary>
    ''' Recomputes the range and pixel coordinates, then Refresh raises Paint, which draws from
    ''' them; before setup it does nothing.
    ''' </summary>
    Public Sub reDrawGraph()

        If setupFlag = False Then
            FindMaxMin()
            ScalePlot()
            Me.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Draws only from graphData and the label controls, so the coordinates must already have been
    ''' computed by reDrawGraph.
    ''' </summary>
    Private Sub DrawAnalogGraph(ByVal e As System.Drawing.Graphics)
        Dim jPoint As Integer
        Dim index As Integer
        Dim axisIndex As Integer
        Dim blockWidth As Single
        Dim blockHeight As Single
        Dim shiftX As Single
        Dim widthOffset As Single
        Dim tmpPoint As Point
        Dim tmpString As String
        Dim tmpWidth As Single
        Dim frameIndex As Integer
        Dim maxValue As Single
        Dim screenSafeFlag As Boolean

        If setupFlag = False Then


            If badDataFlag = False Then

                Try

                    frameIndex = 0

                    titleLabel.Text = "Injector #" & currentInjector & " Current (Amps)"
                    titleLabel.Visible = True
                    ' Centres the title over the plot rectangle.
                    widthOffset = graphData.windowLeft + (graphData.windowWidth - titleLabel.Width) / 2
                    titleLabel.Location = New Point(widthOffset, 1)

                    If Not engineData.peakAndHoldEnable = 0 Then
                        'Draw the target labels
                        targetLabel(0).Location = New Point(graphData.xScreen(0) + 1, graphData.yScreenCurrentLimits(0) + 2)
                        targetLabel(1).Location = New Point(graphData.xScreen(0) + 1, graphData.yScreenCurrentLimits(3) + 2)
                        targetLabel(0).Visible = True
                        targetLabel(1).Visible = True


                        'Draw the target boxes
                        blockWidth = graphData.xScreen(UBound(graphData.xScreen)) - graphData.xScreen(0)
                        blockHeight = graphData.yScreenCurrentLimits(1) - graphData.yScreenCurrentLimits(0)
                        e.FillRectangle(targetBrush, graphData.xScreen(0), graphData.yScreenCurrentLimits(0), blockWidth, blockHeight)
                        blockHeight = graphData.yScreenCurrentLimits(2) - graphData.yScreenCurrentLimits(3)
                        e.FillRectangle(targetBrush, graphData.xScreen(0), graphData.yScreenCurrentLimits(3), blockWidth, blockHeight)

                        'Draw the target bounds
                        For index = 0 To 3
                            e.DrawLine(boundsLinePen, graphData.xScreen(0), graphData.yScreenCurrentLimits(index), _
                            graphData.xScreen(UBound(graphData.xScreen)), graphData.yScreenCurrentLimits(index))
                        Next

                    Else
                        targetLabel(0).Visible = False
                        targetLabel(1).Visible = False
                    End If

                    'Draw the border
                    e.DrawRectangle(borderLinePen, graphData.windowLeft, graphData.windowTop, graphData.windowWidth, graphData.windowHeight)

                    'Plot the data
                    For jPoint = graphData.indexMin To graphData.indexMax - 1
                        e.DrawLine(plotLinePen, graphData.xScreen(jPoint), graphData.yScreen(jPoint), _
                        graphData.xScreen(jPoint + 1), graphData.yScreen(jPoint + 1))
                    Next

                    'Draw the grid lines
                    For index = 0 To UBound(graphData.yRawGridLines)
                        e.DrawLine(gridLinePen, graphData.xScreen(0), graphData.yScreenGridLines(index), _
                        graphData.xScreen(UBound(graphData.xScreen)), graphData.yScreenGridLines(index))
                        ' Label i is centred vertically on grid line i, 10 pixels right of the
                        ' last sample.
                        axisLabel(index).Location = New Point(graphData.xScreen(UBound(graphData.xScreen)) + 10, graphData.yScreenGridLines(index) - axisLabel(index).Height / 2)
                    Next
                Catch

                End Try

            Else
                titleLabel.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' After setup, stores the adaptive flag as 1 or 0 and writes it only when it differs from
    ''' engineData, so updateValues setting Checked to the current value sends nothing; frmSetup is
    ''' refreshed whenever it is visible.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Dim writeData As Byte

        If setupFlag = False Then


            If CheckBox1.Checked = True Then
                writeData = 1
            Else
                writeData = 0
            End If

            If Not (engineData.peakAndHoldAdaptiveEnable = writeData) Then
                engineData.peakAndHoldAdaptiveEnable = writeData
                frmEthernet.WritePeakAndHold()
                setupEnables()
            End If

            If frmSetup.Visible = True Then
                frmSetup.setupPeakAndHold()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies the enable rules from engineData, realTimeData and Timer1, and starts or stops the
    ''' Timer2 poll.
    ''' </summary>
    Public Sub setupEnables()
        Dim index As Integer
        Dim tmpMinMax As MyTextBox
        Dim adaptiveFlag As Boolean

        If engineData.peakAndHoldEnable = 0 Then
            myFrame(1).Visible = False
            myFrame(2).Visible = False
            myFrame(3).Visible = False
            CheckBox1.Visible = False
        Else
            myFrame(1).Visible = True
            myFrame(2).Visible = True
            myFrame(3).Visible = True
            CheckBox1.Visible = True
        End If

        ' adaptiveFlag True here means manual editing is allowed, i.e. adaptive mode is off and
        ' peak-and-hold is enabled.
        If engineData.peakAndHoldAdaptiveEnable = 0 Then
            adaptiveFlag = True
        Else
            adaptiveFlag = False
        End If

        If engineData.peakAndHoldEnable = 0 Then
            adaptiveFlag = False
            CheckBox1.Enabled = False
        Else
            CheckBox1.Enabled = True
        End If

        ' Only the peak and hold frames and boxes 0-15 follow this flag; the shape frame and
        ' flyback boxes 16-23 follow only visibility.
        For index = 1 To 2
            myFrame(index).Enabled = adaptiveFlag
        Next index

        For index = 0 To 15
            controlText(index).Enabled = adaptiveFlag
        Next index

        ' The variable is reused for the fire controls: firing is allowed only when rpm.cal is 10
        ' or below and no Timer1 countdown is running.
        If realTimeData.rpm.cal > 10 Then
            adaptiveFlag = False
        Else
            adaptiveFlag = True
        End If

        If Timer1.Enabled = True Then
            adaptiveFlag = False
        End If

        myFrame(0).Enabled = adaptiveFlag
        For index = 0 To UBound(injectorButton)
            injectorButton(index).Enabled = adaptiveFlag
        Next

        'Start the timer if the adaptive is on
        If engineData.peakAndHoldEnable > 0 And engineData.peakAndHoldAdaptiveEnable > 0 Then
            Timer2.Interval = 5000
            Timer2.Enabled = True
        Else
            Timer2.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Every five seconds, reads peak-and-hold values through frmEthernet and reloads the boxes
    ''' from engineData.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        frmEthernet.ReadPeakAndHoldShort()
        updateValues()
    End Sub
End Class
