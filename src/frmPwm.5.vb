' Edits and displays the two-axis lookup table of the PWM channel selected by myIndex. User values
' are converted to ECU units before they are stored in engineData.pwm(myIndex).xArray and yArray.
' pwmLookup reads live values through pwmPickValue and finds the breakpoints that bracket them on
' each axis. It then recolours those cells through HighlightGrid, and updateCursorDot turns them
' into a pixel position that Grid_Paint marks with a cross. displayState fills the status grid
' from realTimeData, using the row captions set by setupLables; the lookup indices and cursor
' coordinates are fields shared across these calls.
Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' flag True targets xArray, converted by xType, and False targets yArray, converted by yType.
    ''' The value is clamped to its channel range, converted to ECU units, and stored only if the
    ''' axis stays ordered, unless overRideCheck is set. Example: a battery value of 13.8 becomes
    ''' 1380, and a traction value of 12.34 becomes Math.Round(123.4) = 123.
    ''' </summary>
    Private Sub adjustPwmXYArray(ByVal value As Single, ByVal index As Integer, ByVal flag As Boolean, Optional ByVal overRideCheck As Boolean = False)
        ' This sub is used to load slider values into the array 
        Dim channelType As Byte
        Dim adValue As Short
        ' Despite its name, errorFlag True means the new point passed the ordering test and may be
        ' stored.
        Dim errorFlag As Boolean
        Dim length As Byte
        Dim i As Integer

        If flag = True Then
            channelType = engineData.pwm(myIndex).xType
        Else
            channelType = engineData.pwm(myIndex).yType
        End If


        Select Case channelType
            Case PWM_TYPE_TPS
                If value > 100 Then
                    value = 100
                End If
                If value < 0 Then
                    value = 0
                End If
                adValue = PercentToEcuUnits(value)
            Case PWM_TYPE_RPM
                If value > 30000 Then
                    value = 30000
                End If
                If value < 0 Then
                    value = 0
                End If
                adValue = Math.Round(value)
            Case PWM_TYPE_BATTERY_VOLT
                If value > 24 Then
                    value = 24
                End If
                If value < 0 Then
                    value = 0
                End If
                adValue = Math.Round(value * 100)
            Case PWM_TYPE_ANALOG_1 To PWM_TYPE_ANALOG_7
                If value > 5 Then
                    value = 5
                End If
                If value < 0 Then
                    value = 0
                End If
                adValue = VoltsToEcuUnits(value, 5)
            Case PWM_TYPE_ANALOG_8
                If value > 22 Then
                    value = 22
                End If
                If value < 0 Then
                    value = 0
                End If
                adValue = VoltsToEcuUnits(value, 22)
            Case PWM_TYPE_AIR_TEMP, PWM_TYPE_WATER_TEMP, PWM_TYPE_USER_1_TEMP, PWM_TYPE_USER_2_TEMP
                If value < -40 Then
                    value = -40
                End If
                If value > 300 Then
                    value = 300
                End If
                adValue = TemperatureToEcuUnits(value)
            Case PWM_TYPE_MAP
                If value < -3000 Then
                    value = -3000
                End If
                If value > 3000 Then
                    value = 3000
                End If
                adValue = PressureToEcuUnits(value)
            Case PWM_TYPE_BAROMETER
                If value < -3000 Then
                    value = -3000
                End If
                If value > 3000 Then
                    value = 3000
                End If
                adValue = PressureToEcuUnits(value)
            Case PWM_TYPE_TRACTION_CONTROL_IGNITION
                If value < -100 Then
                    value = -100
                End If
                If value > 100 Then
                    value = 100
                End If
                adValue = Math.Round(value * 10)
            Case PWM_TYPE_FREQ_1 To PWM_TYPE_FREQ_4
                If value < 0 Then
                    value = 0
                End If
                If value > 6000 Then
                    value = 6000
                End If
                adValue = frequencyToEcuUnits(value)
            Case PWM_TYPE_TIME
                If value < 0 Then
                    value = 0
                End If
                If value > 300 Then
                    value = 300
                End If
                adValue = TimeToEcuUnits(value)
            Case PWM_TYPE_IAC
                If value < 0 Then
                    value = 0
                End If
                adValue = IacPositionToEcuUnits(value)
            ' An unhandled type shows a message but still goes on to the ordering test with
            ' adValue 0.
            Case Else
                adValue = 0
                MsgBox("AdjustPwmXY: Undefined Case " & channelType)
        End Select

        errorFlag = False
        i = myIndex
        ' This bound is read from xArray and also used for yArray, so both arrays are expected to
        ' share a size; the end indices are compared only with their single neighbour.
        length = UBound(engineData.pwm(i).xArray)

        ' xArray must fall as the index rises, each value strictly between its neighbours.
        ' Example: with xArray(0)=1000 and xArray(2)=600, a value of 900 at index 1 passes, while
        ' 1100 or a value equal to a neighbour is refused.
        If flag = True Then
            If index = 0 Then
                If adValue > engineData.pwm(i).xArray(1) Then
                    errorFlag = True
                End If
            ElseIf index = length Then
                If adValue < engineData.pwm(i).xArray(length - 1) Then
                    errorFlag = True
                End If
            ElseIf adValue < engineData.pwm(i).xArray(index - 1) And adValue > engineData.pwm(i).xArray(index + 1) Then
                errorFlag = True
            End If

            If errorFlag = True Or overRideCheck Then
                engineData.pwm(i).xArray(index) = adValue
            Else
                frmMain.myMsgBox("Y axis must be decreasing", myMsgBoxType.Ok)
            End If
        Else
            If index = 0 Then
                If adValue < engineData.pwm(i).yArray(1) Then
                    errorFlag = True
                End If
            ElseIf index = length Then
                If adValue > engineData.pwm(i).yArray(length - 1) Then
                    errorFlag = True
                End If
            ElseIf adValue > engineData.pwm(i).yArray(index - 1) And adValue < engineData.pwm(i).yArray(index + 1) Then
                errorFlag = True
            End If

            If errorFlag = True Or overRideCheck Then
                engineData.pwm(i).yArray(index) = adValue
            Else
                frmMain.myMsgBox("X axis must be increasing", myMsgBoxType.Ok)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while offline or while the channel is disabled. True restores gridColor on the
    ''' four bracketing cells and False paints them red; either way the cursor position is then
    ''' recomputed. grid.Item takes (column, row), so the Y indices select columns and the X indices
    ''' select rows.
    ''' </summary>
    Private Sub HighlightGrid(ByVal backGroundFlag As Boolean)
        Dim cellColor As Color

        If ecuOnline = False Then
            Exit Sub
        End If

        If engineData.pwm(myIndex).enable > 0 Then
            Me.SuspendLayout()

            If backGroundFlag = True Then
                cellColor = gridColor
            Else
                cellColor = Color.Red
            End If

            grid.Item(lookupY1, lookupX1).Style.BackColor = cellColor
            grid.Item(lookupY1, lookupX2).Style.BackColor = cellColor
            grid.Item(lookupY2, lookupX1).Style.BackColor = cellColor
            grid.Item(lookupY2, lookupX2).Style.BackColor = cellColor
            updateCursorDot()
            Me.ResumeLayout()
        End If
    End Sub

    Private Sub pwmLookup()
        Dim length As Byte
        Dim i As Integer

        ' The old cells must be uncoloured here, before the indices are reset, or the previous
        ' highlight would stay red.
        HighlightGrid(True)

        length = UBound(engineData.pwm(myIndex).yArray)
        lookupX1 = 0
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0

        xValue = pwmPickValue(engineData.pwm(myIndex).xType)
        yValue = pwmPickValue(engineData.pwm(myIndex).yType)

        ' yArray rises, so the last i with yValue above yArray(i) is the lower bracket. xArray
        ' falls, so the last i with xValue below xArray(i) is its bracket. Example: yArray 0,
        ' 1000, 2000 and yValue 1500 give lookupY1=1 and lookupY2=2. A value below every
        ' breakpoint leaves both indices at 0.
        For i = 0 To length
            If yValue > engineData.pwm(myIndex).yArray(i) Then
                lookupY1 = i
                lookupY2 = i + 1
            End If
            If xValue < engineData.pwm(myIndex).xArray(i) Then
                lookupX1 = i
                lookupX2 = i + 1
            End If
        Next


        ' A value past the last breakpoint makes the second index length+1. Clamping it keeps the
        ' array and grid reads in range.
        If lookupY2 > length Then
            lookupY2 = length
        End If

        If lookupX2 > length Then
            lookupX2 = length
        End If

        HighlightGrid(False)
    End Sub

    ''' <summary>
    ''' Returns the live reading for a channel type in ECU units, so pwmLookup can compare it
    ''' directly with the stored breakpoints. Most branches use the same converter, or the same ×100
    ''' battery scaling, that adjustPwmXYArray applies when storing. Unknown types give 0.
    ''' </summary>
    Private Function pwmPickValue(ByVal channelType As Byte) As Single
        Select Case channelType
            Case PWM_TYPE_RPM
                Return realTimeData.rpm.cal
            Case PWM_TYPE_BATTERY_VOLT
                Return realTimeData.battery.cal * 100
            Case PWM_TYPE_TPS
                Return PercentToEcuUnits(realTimeData.tps.cal)
            Case PWM_TYPE_MAP
                Return PressureToEcuUnits(realTimeData.map.cal)
            Case PWM_TYPE_BAROMETER
                Return PressureToEcuUnits(realTimeData.barometer.cal)
            Case PWM_TYPE_AIR_TEMP
                Return TemperatureToEcuUnits(realTimeData.air.cal)
            Case PWM_TYPE_WATER_TEMP
                Return TemperatureToEcuUnits(realTimeData.water.cal)
            Case PWM_TYPE_ANALOG_1
                Return VoltsToEcuUnits(realTimeData.userAnalog(0).cal, 5)
            Case PWM_TYPE_ANALOG_2
                Return VoltsToEcuUnits(realTimeData.userAnalog(1).cal, 5)
            Case PWM_TYPE_ANALOG_3
                Return VoltsToEcuUnits(realTimeData.userAnalog(2).cal, 5)
            Case PWM_TYPE_ANALOG_4
                Return VoltsToEcuUnits(realTimeData.userAnalog(3).cal, 5)
            Case PWM_TYPE_ANALOG_5
                Return VoltsToEcuUnits(realTimeData.userAnalog(4).cal, 5)
            Case PWM_TYPE_ANALOG_6
                Return VoltsToEcuUnits(realTimeData.userAnalog(5).cal, 5)
            Case PWM_TYPE_ANALOG_7
                Return VoltsToEcuUnits(realTimeData.userAnalog(6).cal, 5)
            Case PWM_TYPE_ANALOG_8
                Return VoltsToEcuUnits(realTimeData.userAnalog(7).cal, 22)
            Case PWM_TYPE_USER_1_TEMP
                Return TemperatureToEcuUnits(realTimeData.user1Temp.cal)
            Case PWM_TYPE_USER_2_TEMP
                Return TemperatureToEcuUnits(realTimeData.user2Temp.cal)
            Case PWM_TYPE_TRACTION_CONTROL_IGNITION
                Return compFactors.tcIgnitionComp
            Case PWM_TYPE_FREQ_1
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(0).cal)
            Case PWM_TYPE_FREQ_2
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(1).cal)
            Case PWM_TYPE_FREQ_3
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(2).cal)
            Case PWM_TYPE_FREQ_4
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(3).cal)
            ' The time reading is taken per channel from pwmTime at myIndex.
            Case PWM_TYPE_TIME
                Return TimeToEcuUnits(realTimeData.pwmTime(myIndex))
            Case PWM_TYPE_IAC
                Return realTimeData.iacPosition
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Converts the lookup cell and the live values into pixel coordinates for the Grid_Paint
    ''' cross. It interpolates within the cell so the mark moves smoothly between breakpoints.
    ''' </summary>
    Private Sub updateCursorDot()
        ' Add 1 to the index to account for the top header row
        Dim lookupY As Byte = lookupY1 + 1
        Dim lookupX As Byte = lookupX1 + 1
        Dim columnWidth As Single = grid.Columns(2).Width
        Dim rowHeight As Single = grid.Rows(2).Height

        Dim column As Single
        Dim row As Single
        Dim delta As Single
        Dim rec As System.Drawing.Rectangle
        Dim y1, y2, y As Single
        Dim x1, x2, x As Single

        column = grid.RowHeadersWidth + columnWidth * lookupY
        row = grid.ColumnHeadersHeight + rowHeight * lookupX

        ' Each branch picks a reference cell, stepping back one column or row when an index
        ' reaches the grid edge. It then places the start point half a cell from that cell's edge.
        If lookupY < grid.RowCount And lookupX < grid.ColumnCount Then
            ' Look up inside the grid
            rec = Me.grid.GetCellDisplayRectangle(lookupY, lookupX, True)
            column = rec.Left + rec.Width - 3 * columnWidth / 2
            row = rec.Top + rec.Height - rowHeight / 2
        ElseIf lookupY >= grid.ColumnCount And lookupX < grid.RowCount Then
            ' Look at the bottom edge of the grid 
            rec = Me.grid.GetCellDisplayRectangle(lookupY - 1, lookupX, True)
            column = rec.Left + rec.Width - 1 * columnWidth / 2
            row = rec.Top + rec.Height - rowHeight / 2
        ElseIf lookupY < grid.ColumnCount And lookupX >= grid.RowCount Then
            ' Look at the far right of the grid 
            rec = Me.grid.GetCellDisplayRectangle(lookupY, lookupX - 1, True)
            column = rec.Left + rec.Width - 3 * columnWidth / 2
            row = rec.Top + rec.Height + rowHeight / 2
        Else
            ' Look to the Lower right of the grid
            rec = Me.grid.GetCellDisplayRectangle(lookupY - 1, lookupX - 1, True)
            column = rec.Left + rec.Width - 1 * columnWidth / 2
            row = rec.Top + rec.Height + rowHeight / 2
        End If

        ' Y is interpolated horizontally
        y = yValue
        y1 = engineData.pwm(myIndex).yArray(lookupY1)
        y2 = engineData.pwm(myIndex).yArray(lookupY2)
        ' Example: y1=1000, y2=2000, yValue=1500 and a 60 pixel column give delta 30, halfway
        ' across the cell.
        If y2 = y1 Then
            ' Avoid divide by zero
            delta = 0
        Else
            delta = (y - y1) / (y2 - y1) * columnWidth
            ' Adding -column+5 leaves the column at 5 pixels, pinning the mark to the left edge.
            If rec.X = 0 Then
                ' special case for the left most column
                delta = -column + 5
            End If
        End If
        column = column + delta

        ' x is interpolated vertically
        x = xValue
        x1 = engineData.pwm(myIndex).xArray(lookupX1)
        x2 = engineData.pwm(myIndex).xArray(lookupX2)
        ' Equal breakpoints lift the mark a whole row. Otherwise, x1=800, x2=600, xValue=700 and
        ' 20 pixel rows give -(100)/(200)*20 = -10, half a row upward.
        If x2 = x1 Then
            ' Avoid divide by zero
            delta = -rowHeight
        Else
            ' the negative accounts for the row heading being upside down
            delta = -(x - x2) / (x1 - x2) * rowHeight
        End If
        row = row + delta

        ' GetCellDisplayRectangle returns an empty rectangle for a cell that is not displayed.
        ' Coordinates near zero therefore park the cross at -10, where its 5 pixel arms fall
        ' outside the visible grid.
        If rec.X < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = column
        End If

        If rec.Y < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = row
        End If

    End Sub

    ''' <summary>
    ''' Draws two crossing 10 pixel diagonals centred on the last coordinates from updateCursorDot.
    ''' Nothing is drawn while offline or while the channel is disabled.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles grid.Paint

        If ecuOnline = False Then
            Exit Sub
        End If

        If engineData.pwm(myIndex).enable > 0 Then
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
        End If
    End Sub

    ''' <summary>
    ''' Fills a whole axis with evenly spaced points: afText(0) is the upper end and afText(1) the
    ''' lower. A button Tag of 0 selects xArray, and any other Tag selects yArray. All eight points
    ''' (0 to 7) are written with overRideCheck set, because the neighbours still hold old values
    ''' mid-fill and the ordering test would reject them.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim spacing As Single
        Dim index As Integer
        Dim j As Integer
        Dim k As Integer
        Dim value As Single
        Dim start As Single
        Dim maxDistance As Single
        Dim tempX As Single

        index = CInt(CType(sender, Button).Tag)
        tempX = afText(1).SingleValue
        maxDistance = afText(0).SingleValue

        If tempX < maxDistance Then
            ' xArray is filled downward from the upper end, which keeps its falling order.
            ' Example: ends 7000 and 0 give spacing -1000, so the points are 7000, 6000, … 0.
            If index = 0 Then
                k = 7
                value = tempX
                start = maxDistance
                spacing = (value - start) / k

                For j = 0 To 7
                    value = start + spacing * j
                    ' Each point still goes through the channel clamp, so ends outside the range
                    ' produce repeated clamped values.
                    adjustPwmXYArray(value, j, True, True)
                Next
            Else
                ' yArray is filled upward from the lower end, matching its rising order.
                k = 7
                value = maxDistance
                start = tempX
                spacing = (value - start) / k

                For j = 0 To 7
                    value = start + spacing * j
                    adjustPwmXYArray(value, j, False, True)
                Next
            End If

            ' The text refresh and frmEthernet.WritePwm run once, after all eight points are
            ' stored.
            UpdateText()
            frmEthernet.WritePwm(myIndex)
        Else
            ' Equal ends are refused as well, since a spacing of 0 would make every point the
            ' same.
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If
    End Sub

    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    Private Sub menuSmoothR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothR.Click
        SmoothR()
    End Sub

    Private Sub menuSmoothC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothC.Click
        SmoothC()
    End Sub

    ''' <summary>
    ''' Moves the highlight and cursor to the live operating point first, then rewrites the status
    ''' grid.
    ''' </summary>
    Public Sub updateValues()
        pwmLookup()
        displayState()
    End Sub

    ''' <summary>
    ''' Status rows are 0 state, 1 Y-axis value, 2 X-axis value, 3 duty, 4 frequency, and 5 to 8 the
    ''' closed-loop fields. Column 0 holds captions and column 1 holds values.
    ''' </summary>
    Public Sub displayState()
        Dim closedLoopFormat As String
        Dim closedLoopUnits As String
        Dim i, j, length1, length2 As Integer
        Dim state As Byte
        Dim value As Single

        If ecuOnline = False Then
            ' Rows with an empty caption stay blank and captioned rows show "--", so the
            ' placeholder appears only where a field exists.
            For i = 0 To dataGrid.RowCount - 1
                If dataGrid(0, i).Value = "" Then
                    dataGrid(1, i).Value = ""
                Else
                    dataGrid(1, i).Value = "--"
                End If
            Next
            dataGrid(1, 0).Value = "Offline"
            Exit Sub
        End If


        If engineData.pwm(myIndex).enable = 0 Then
            dataGrid(1, 0).Value = "Disabled"
            ' Starts at row 1 because row 0 has just been set to "Disabled".
            For j = 1 To dataGrid.RowCount - 1
                If dataGrid(0, j).Value = "" Then
                    dataGrid(1, j).Value = ""
                Else
                    dataGrid(1, j).Value = "--"
                End If
            Next
            Exit Sub
        End If

        ' closedLoopFlag 0 is open loop: the state code is shown, and rows 5 to 8 lose their
        ' captions as well as their values. That keeps those rows blank in later offline and
        ' disabled passes.
        If engineData.pwm(myIndex).closedLoopFlag = 0 Then
            state = realTimeData.pwmState(myIndex)
            If state = PWM_STATE_OFF Then
                dataGrid(1, 0).Value = "Off"
            ElseIf state = PWM_STATE_ARMED Then
                dataGrid(1, 0).Value = "Armed"
            ElseIf state = PWM_STATE_START Then
                dataGrid(1, 0).Value = "On"
            Else
                dataGrid(1, 0).Value = "Unknown"
            End If


            ' Clear closed loop specific fields
            dataGrid(0, 6).Value = ""
            dataGrid(0, 5).Value = ""
            dataGrid(0, 7).Value = ""
            dataGrid(0, 8).Value = ""

            ' Clear closed loop specific fields
            dataGrid(1, 6).Value = ""
            dataGrid(1, 5).Value = ""
            dataGrid(1, 7).Value = ""
            dataGrid(1, 8).Value = ""

        Else

            dataGrid(1, 0).Value = "Closed Loop"

            ' Closed loop specific fields
            dataGrid(0, 6).Value = "Measured Value"
            dataGrid(0, 5).Value = "Desired Value"
            dataGrid(0, 7).Value = "Error"
            dataGrid(0, 8).Value = "Feed Forward"

            ' Desired, measured and error values share one format and unit string. Feed forward is
            ' converted the same way as duty and shown as a percentage to one decimal place.
            closedLoopFormat = pickClosedLoopFormat()
            closedLoopUnits = pickClosedLoopUnits()
            dataGrid(1, 5).Value = realTimeData.pwmCtrlDesired(myIndex).ToString(closedLoopFormat) & " " & closedLoopUnits
            dataGrid(1, 6).Value = realTimeData.pwmCtrlMeasured(myIndex).ToString(closedLoopFormat) & " " & closedLoopUnits
            dataGrid(1, 7).Value = realTimeData.pwmCtrlError(myIndex).ToString(closedLoopFormat) & " " & closedLoopUnits
            dataGrid(1, 8).Value = EcuUnitsToPwm(realTimeData.pwmFeedForward(myIndex)).ToString("F1") & " %"
        End If


        dataGrid(1, 1).Value = pickValuewithUnits(engineData.pwm(myIndex).yType)
        dataGrid(1, 2).Value = pickValuewithUnits(engineData.pwm(myIndex).xType)
        dataGrid(1, 3).Value = EcuUnitsToPwm(realTimeData.pwmDuty(myIndex)).ToString("F1") & " %"

        ' Channels 0, 1, 4 and 5 index pwmFrequencyArray with pwmFrequencyIndexA, and every other
        ' channel uses pwmFrequencyIndexB.
        If myIndex = 0 Or myIndex = 1 Or myIndex = 4 Or myIndex = 5 Then
            dataGrid(1, 4).Value = pwmFrequencyArray(engineData.pwmFrequencyIndexA).ToString("F1") & " Hz"
        Else
            dataGrid(1, 4).Value = pwmFrequencyArray(engineData.pwmFrequencyIndexB).ToString("F1") & " Hz"
        End If
    End Sub

    ''' <summary>
    ''' Row 1 gets the Y-axis caption and row 2 the X-axis caption, matching where displayState
    ''' writes the values. Rows 5 to 8 get their captions only from displayState.
    ''' </summary>
    Private Sub setupLables()
        dataGrid(0, 0).Value = "State"       ' PWM state
        dataGrid(0, 2).Value = pickLabel(engineData.pwm(myIndex).xType)
        dataGrid(0, 1).Value = pickLabel(engineData.pwm(myIndex).yType)
        dataGrid(0, 3).Value = "PWM Duty Cycle"
        dataGrid(0, 4).Value = "PWM Frequency"
    End Sub

End Class
