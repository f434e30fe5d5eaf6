Public Class frm2dGraph

    Private windowNumber As Int32
    Private setupFlag As Boolean

    Private graphData As Graph2DType
    Private plotLinePen As Pen = New Pen(Color.LimeGreen, 1)
    Private plotBorderPen As Pen = New Pen(Color.Green, 0.1)
    Private plotGridPen As Pen = New Pen(Color.White, 0.1)
    Private nMax As Int32
    ''' <summary>
    ''' Both buffers hold indices 0 to 50, so a source table with more than 51 entries raises an
    ''' index error when it is copied in below.
    ''' </summary>
    Private myData(50) As Single
    Private myXdata(50) As Single

#Region "Form Events - setup, initiate, resize, etc..."
    Public Sub New()

        InitializeComponent()
        setupFlag = True
        ' windowNumber indexes saveWindow and must match the value stored in windowWithFocus on
        ' activation.
        windowNumber = 56     'Must be unique for every instance of main form !!!!


        Me.DoubleBuffered = True
        Me.Text = "2D Parameter Plot"

        plotGridPen.DashStyle = Drawing2D.DashStyle.Dot

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        windowWithFocus = 56      'This is a global variable

    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        'Becomes inactive when another app acquires focus

        windowWithFocus = 0

    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        'Unload form but keep it in memory ...

        'if closed by user (clx button), set saveWindow open property to false
        'if close is a result of the main form closing, ignore close button
        If (e.CloseReason = CloseReason.UserClosing) Then
            'Set the saveWindow state to closed (false)
            'the saveWindow setting will be checked when opening the window
            saveWindow(windowNumber).open = False
        End If

        'Save the open window state
        saveWindow(windowNumber).windowState = Me.WindowState

        ' While overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' this instance and its data survive for reuse.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Public Sub SetupWindow()

        'Setup the window size, position

        saveWindow(windowNumber).open = True     'Send window setup info

        'Special setup only when setting up a normal window
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        ' Bounds are applied only while Normal, so they become the restore bounds before a saved
        ' maximized state takes over.
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)  'Restore window

        Me.Visible = True

        'Set the form size and location for the panel - do this to make sure the large control
        'doesn't push out the current application screen
        'Not needed on this form but function call remains to make it consistant with other childform calls
        SetupFrame()

        setupFlag = False

    End Sub

    Public Sub SaveFormPosition()

        'Save the window position - use in the resize end event
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frm2dGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        DrawGraph(e.Graphics)


    End Sub

    Private Sub frm2dGraph_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' SetupWindow assigns geometry before graphData is built. setupFlag stays True until
        ' SetupFrame has run, so those resizes skip rescaling.
        If setupFlag = True Then
            'Ignore the setup resize
        Else
            ScalePlot()
            Me.Refresh()
        End If


    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        'To reduce flicker, intallize window coordinates and size when resizing is done
        'This reduces/eliminates update during the resize itself

        SaveFormPosition()       'Save window geometry
        Me.Refresh()

    End Sub

    Private Sub SetupFrame()
        'Setup function is called to set up controls, size form, and fill in it content

        initGraphData()

    End Sub

#End Region

    Public Sub updateGraph()


        Dim userChord As Byte

        Debug.Print("updateGraph " & CStr(windowWithFocus))
        ' Reset so that a stale count from the last selection is never replotted.
        nMax = 0

        Select Case windowWithFocus
            Case engineChoice.fuelAngle
                Me.Text = "Fuel Angle Plot"
                nMax = UBound(engineData.fuelAngleArray)
                For i = 0 To nMax
                    myData(i) = engineData.fuelAngleArray(i)
                    myXdata(i) = i
                Next i

            Case engineChoice.batteryFuelComp
                ' These checks are independent. If more than one grid reports focus, the last
                ' matching table wins.
                If frmComp.BatteryFuelGridFocus Then

                    Me.Text = "Battery Voltage Compensation - Fuel Plot"
                    nMax = UBound(engineData.batteryFuelCompArray)
                    For i = 0 To nMax
                        myData(i) = engineData.batteryFuelCompArray(i)
                        myXdata(i) = i
                    Next i
                End If

                If frmComp.BaroFuelGridFocus Then

                    Me.Text = "Barometer Compensation - Fuel Plot"
                    nMax = UBound(engineData.baroFuelCompArray)
                    For i = 0 To nMax
                        myData(i) = engineData.baroFuelCompArray(i)
                        myXdata(i) = i
                    Next i
                End If

                If frmComp.BaroIgnGridFocus Then
                    Me.Text = "Barometer Compensation - Ignition Plot "
                    nMax = UBound(engineData.baroIgnCompArray)
                    For i = 0 To nMax
                        myData(i) = engineData.baroIgnCompArray(i)
                        myXdata(i) = i
                    Next i
                End If

            Case engineChoice.user1, engineChoice.user2, engineChoice.user3, _
                engineChoice.user4, engineChoice.user5, engineChoice.user6, engineChoice.user7, engineChoice.user8

                ' The user cases are offset by 60 in windowWithFocus. userChord indexes
                ' engineData.user from zero and is shown one-based in the title.
                userChord = CType(windowWithFocus - 60, Byte)

                Me.Text = "User #" & CStr(userChord + 1) & ": " & userInputChannelArray(engineData.user(userChord).channel) & _
                    "  - " & userInputTypeArray(engineData.user(userChord).type)

                nMax = UBound(engineData.user(userChord).channelArray)
                For i = 0 To nMax
                    myData(i) = engineData.user(userChord).typeArray(i)
                    myXdata(i) = engineData.user(userChord).channelArray(i)
                Next i

            Case engineChoice.mapCompensation
                'frmMapComp windows, adjust to set window active flag

                Debug.Print("updateGraph " & CStr(mapCompWindowFocusFlag))
                Select Case mapCompWindowFocusFlag
                    ' Nothing is loaded, so nMax stays 0 and the help text is drawn.
                    Case compMap.none

                    Case compMap.ignition
                        Me.Text = "Map Compensation - Ignition"

                        nMax = UBound(engineData.mapCompIgnitionArray)
                        For i = 0 To nMax
                            myData(i) = engineData.mapCompIgnitionArray(i)
                            myXdata(i) = engineData.mapCompMapArray(i)
                        Next i

                    Case compMap.fuel
                        Me.Text = "Map Compensation - Fuel"

                        nMax = UBound(engineData.mapCompIgnitionArray)
                        For i = 0 To nMax
                            myData(i) = engineData.mapCompFuelArray(i)
                            myXdata(i) = engineData.mapCompMapArray(i)
                        Next i

                End Select
        End Select


        ' A plot needs at least two points. A one-entry table, or a selection that matched no
        ' case, leaves nMax at 0 and shows the help text.
        If nMax > 0 Then
            initGraphData()
            Me.Refresh()
        Else
            Me.Text = "2D Parameter Plot"
            Me.Refresh()
        End If

    End Sub

 

#Region "Initialize and plott graph"

    ''' <summary>
    ''' Copies the working buffers into graphData and sets the axis limits. It must run before
    ''' ScalePlot, which reads these arrays and limits.
    ''' </summary>
    Private Sub initGraphData()


        'Total data points is nMax
        ReDim graphData.xData(nMax)
        ReDim graphData.yData(nMax)
        ReDim graphData.xRaw(nMax)
        ReDim graphData.yRaw(nMax)

        For i = 0 To nMax
            graphData.xRaw(i) = myXdata(i)
            graphData.yRaw(i) = myData(i)
        Next i


        'Set min/max values for x and y data 
        graphData.xMin = graphData.xRaw(0)
        graphData.xMax = graphData.xRaw(UBound(graphData.xRaw))
        graphData.yMin = graphData.yRaw(0)
        graphData.yMax = graphData.yRaw(0)

        For i = 1 To UBound(graphData.yRaw)
            If (graphData.yRaw(i) > graphData.yMax) Then
                graphData.yMax = graphData.yRaw(i)
            End If
            If (graphData.yRaw(i) < graphData.yMin) Then
                graphData.yMin = graphData.yRaw(i)
            End If
        Next i


        'Correct for the y-min or y-max values are the same
        'fudge up the high min-max range by +/- 10 %
        Dim myRange As Single = CType((graphData.yMax - graphData.yMin) * 0.05, Single)
        graphData.yMin -= myRange
        graphData.yMax += myRange

        ' Flat data leaves a zero span even after padding. Widening by 0.5 each way keeps
        ' ScalePlot from dividing by zero.
        If (graphData.yMin = graphData.yMax) Then
            graphData.yMin = CType(graphData.yMin - 0.5, Single)
            graphData.yMax = CType(graphData.yMax + 0.5, Single)
        End If

        ScalePlot()

    End Sub

    Private Sub ScalePlot()
        'This routine is called in initiatlization routine and when the graph is resized

        If (nMax > 0) Then

            'Setup drawing area
            'Leave a 10 pixel wide margin on all sides around control
            graphData.windowTop = 10
            graphData.windowLeft = 10
            ' ClientSize excludes the title bar and borders, so the margins are measured inside
            ' the drawable area.
            graphData.windowHeight = Me.ClientSize.Height - (2 * 10)
            graphData.windowWidth = Me.ClientSize.Width - (2 * 10)


            'map data points to graph
            For i = 0 To UBound(graphData.xRaw)

                ' xMin and xMax are the first and last raw x values, so x must ascend for the line
                ' to run left to right. Example: client width 292 gives windowWidth 272; with x
                ' from 0 to 10, x = 5 maps to 10 + 5 * 272 / 10 = 146.
                graphData.xData(i) = graphData.windowLeft + (graphData.xRaw(i) - graphData.xMin) * graphData.windowWidth / _
                    (graphData.xMax - graphData.xMin)

                ' Screen y grows downward, so yMin lands on the bottom edge (windowTop +
                ' windowHeight) and yMax on windowTop.
                graphData.yData(i) = graphData.windowTop + graphData.windowHeight - (graphData.windowHeight * _
                    (graphData.yRaw(i) - graphData.yMin) / (graphData.yMax - graphData.yMin))
            Next i

        End If

    End Sub

    Private Sub DrawGraph(ByVal e As Graphics)


        If (nMax > 0) Then
            'Clear Back ground
            e.Clear(Color.Black)
            ' The help label is a child control, so it must be hidden or it would paint over the
            ' chart.
            Label1.Visible = False

            'Draw plot
            For i = 0 To UBound(graphData.xData) - 1
                e.DrawLine(plotLinePen, graphData.xData(i), graphData.yData(i), graphData.xData(i + 1), graphData.yData(i + 1))

                'Add hash mark for seconds - automatically scales based on window size and # datapoints
                e.DrawLine(plotGridPen, graphData.xData(i), graphData.windowTop, graphData.xData(i), _
                    graphData.windowTop + graphData.windowHeight)
            Next i

            'Draw boarder around graph to make it stand out from back ground
            e.DrawRectangle(plotBorderPen, graphData.windowLeft, graphData.windowTop, graphData.windowWidth, _
                graphData.windowHeight)

        Else
            'Label window
            e.Clear(Label1.BackColor)
            Label1.Visible = True
            ' The designer places the label elsewhere; it is moved here to sit inside the 10 pixel
            ' margin.
            Label1.Location = New Point(10, 10)
            If ignitionOnlyFlag = True Then
                Label1.Text = "This window plots 2D parameters that are selected. These include:" & vbCrLf & _
                    "User Inputs Modify Ignition #1-8"
            Else
                Label1.Text = "This window plots 2D parameters that are selected. These include:" & vbCrLf & _
                    "Fuel Angle" & vbCrLf & _
                    "Battery Voltage Compensation - Fuel" & vbCrLf & _
                    "User Inputs Modify Fuel/Ignition #1-8"
            End If


        End If


    End Sub


#End Region

End Class
