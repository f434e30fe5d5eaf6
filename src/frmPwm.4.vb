' Edits one ECU PWM table: a main 2D grid of values, an x-axis grid that uses only column 0, a
' y-axis grid that uses only row 0, and two further grids held in myGrid. Focus handlers record
' the active grid in gridWithFocus, and Smooth, SmoothR and SmoothC branch on that code. Edits and
' smoothing both act on a rectangle whose bounds live in the shared selectedRowMin/Max and
' selectedColMin/Max fields, which the FindMaxMinSelectedRegion methods fill. Each changed value
' is converted to ECU units, stored in engineData.pwm(myIndex) and redisplayed, and the table is
' then sent with frmEthernet.WritePwm.
Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents is what lets the CellBeginEdit and CellEndEdit handlers below attach through
    ''' their Handles clauses; the focus handlers have no Handles clause.
    ''' </summary>
    Private WithEvents grid As MyOtherDataGridView, xGrid As MyOtherDataGridView, yGrid As MyOtherDataGridView


    ''' <summary>
    ''' Builds eight evenly spaced default breakpoints for the sensor type myType and stores them in
    ''' the x axis when myAxis is 0, otherwise in the y axis, of engineData.pwm(myIndex).
    ''' </summary>
    Private Sub setupDefaultAxis(ByVal myType As Byte, ByVal myAxis As Byte)

        ' 2 ^ 3 - 1 evaluates to 7, so the loops cover indexes 0 to 7 (eight breakpoints); myData
        ' has nine slots and the last one is never filled.
        Dim myCount As Byte = 2 ^ 3 - 1
        Dim myData(8) As Short

        ' Defaults are written only while writeDefaultsFlag is True. The flag is cleared at
        ' the end of every call, so setting it affects just the next call.
        If writeDefaultsFlag = True Then
            For i = 0 To myCount
                Select Case myType
                    Case PWM_TYPE_RPM
                        ' RPM example: 0, 1000, 2000 … 7000.
                        myData(i) = 1000 * i
                    Case PWM_TYPE_TPS
                        ' Throttle runs from 0 to 100 percent in steps of 100/7; i = 7 gives
                        ' exactly 100.
                        myData(i) = PercentToEcuUnits(100.0 / myCount * i)
                    Case PWM_TYPE_MAP
                        ' The full-scale pressure depends on systemPressureType: 14.7 when it is
                        ' 0, otherwise 101, split into seven steps before conversion to ECU units.
                        If engineData.systemPressureType = 0 Then
                            myData(i) = PressureToEcuUnits(14.7 / myCount * i)
                        Else
                            myData(i) = PressureToEcuUnits(101.0 / myCount * i)
                        End If
                    Case PWM_TYPE_BAROMETER
                        If engineData.systemPressureType = 0 Then
                            myData(i) = PressureToEcuUnits(14.7 / myCount * i)
                        Else
                            myData(i) = PressureToEcuUnits(101.0 / myCount * i)
                        End If
                    Case PWM_TYPE_AIR_TEMP, PWM_TYPE_WATER_TEMP, PWM_TYPE_USER_1_TEMP, PWM_TYPE_USER_2_TEMP
                        ' With systemTempType 1 the points are 0, 20 … 140; otherwise they are
                        ' -40, -10 … 170 in 30-degree steps.
                        If engineData.systemTempType = 1 Then
                            myData(i) = TemperatureToEcuUnits(i * 20)
                        Else
                            myData(i) = TemperatureToEcuUnits(-40 + i * 30)
                        End If
                    Case PWM_TYPE_ANALOG_1 To PWM_TYPE_ANALOG_7
                        ' Analog inputs 1 to 7 span 0 to 5 volts, about 0.714 V per step. The
                        ' second argument passes the same 5.0 full scale.
                        myData(i) = VoltsToEcuUnits(i / myCount * 5.0, 5.0F)
                    Case PWM_TYPE_ANALOG_8
                        ' Analog 8 uses a 22-volt range instead of 5.
                        myData(i) = VoltsToEcuUnits(i / myCount * 22.0, 22.0F)
                    Case PWM_TYPE_BATTERY_VOLT
                        ' Battery voltage is written directly, not through a converter: 800, 900 …
                        ' 1500.
                        myData(i) = 800 + 100 * i
                    Case PWM_TYPE_IAC
                        ' IAC gives 0, 10 … 70. Any unlisted type falls through to Case Else,
                        ' which yields the same values.
                        myData(i) = 10 * i
                    Case Else
                        myData(i) = i * 10
                End Select
            Next i

            ' The x axis is stored in reverse order (xArray(0) = myData(7)), so an RPM x axis runs
            ' 7000 down to 0. The y axis is stored in ascending order.
            For i = 0 To myCount
                If myAxis = 0 Then
                    engineData.pwm(myIndex).xArray(i) = myData(myCount - i)

                Else
                    engineData.pwm(myIndex).yArray(i) = myData(i)
                End If
            Next i
        End If

        ' Runs whether or not defaults were written.
        writeDefaultsFlag = False

    End Sub
    ''' <summary>
    ''' Focus on the main grid: clears the selection in the other four grids and sets code 1, which
    ''' the smoothing entry points use to pick the main grid.
    ''' </summary>
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        xGrid.ClearSelection()
        yGrid.ClearSelection()
        myGrid(0).ClearSelection()
        myGrid(1).ClearSelection()
        gridWithFocus = 1
    End Sub
    ''' <summary>
    ''' Focus on the x-axis grid sets code 2.
    ''' </summary>
    Private Sub xgridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        grid.ClearSelection()
        yGrid.ClearSelection()
        myGrid(0).ClearSelection()
        myGrid(1).ClearSelection()
        gridWithFocus = 2
    End Sub
    ''' <summary>
    ''' Focus on the y-axis grid sets code 3.
    ''' </summary>
    Private Sub ygridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        xGrid.ClearSelection()
        grid.ClearSelection()
        myGrid(0).ClearSelection()
        myGrid(1).ClearSelection()
        gridWithFocus = 3
    End Sub
    ''' <summary>
    ''' Clears the selection in all five grids but leaves gridWithFocus unchanged.
    ''' </summary>
    Private Sub ctrlFrameVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        xGrid.ClearSelection()
        grid.ClearSelection()
        myGrid(0).ClearSelection()
        myGrid(1).ClearSelection()
        yGrid.ClearSelection()
    End Sub
    ''' <summary>
    ''' Shared focus handler for both myGrid grids. The sender's Tag picks the grid: Tag 0 gives
    ''' code 4, and any other Tag gives code 5. Only the other myGrid grid loses its selection.
    ''' </summary>
    Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim x As Integer

        x = CType(sender, MyOtherDataGridView).Tag

        xGrid.ClearSelection()
        yGrid.ClearSelection()
        grid.ClearSelection()

        If x = 0 Then
            myGrid(1).ClearSelection()
            gridWithFocus = 4
        Else
            myGrid(0).ClearSelection()
            gridWithFocus = 5
        End If

    End Sub

    ''' <summary>
    ''' Paints the edited cell white while it is being edited. It also captures the selection
    ''' rectangle now, before editing can change the selection, so that CellEndEdit can apply the
    ''' typed value to every cell in that rectangle.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit

        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        FindMaxMinSelectedRegion()

    End Sub
    ''' <summary>
    ''' Restores the cell colour: gridColor when the table is enabled, DISABLE_COLOR when it is not.
    ''' Unless the edit was cancelled with Esc, it writes the entered value into every cell of the
    ''' rectangle saved at begin-edit, then sends the table.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellEndEdit

        Dim k As Integer, m As Integer
        Dim c As Color
        Dim v As Single, temp, temp1 As Single, x As Boolean

        If engineData.pwm(myIndex).enable > 0 Then
            c = gridColor
        Else
            c = DISABLE_COLOR
        End If

        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = c

        If grid.myEscKeyPressedFlag = False Then

            Try
                ' If the text cannot be converted to Single, the catch falls back to the value the
                ' edited cell already holds, converted back from ECU units. Bad input therefore
                ' copies the old value across the selection.
                v = CType(grid(e.ColumnIndex, e.RowIndex).Value, Single)
            Catch
                v = EcuUnitsToClosedLoopPwmByte(engineData.pwm(myIndex).array(e.ColumnIndex, e.RowIndex), False)
            End Try

            ' Uses the bounds captured in Grid_CellBeginEdit. A non-rectangular selection still
            ' fills its whole bounding box.
            For m = selectedRowMin To selectedRowMax
                For k = selectedColMin To selectedColMax
                    temp1 = adjustPwmArray(v, k, m)
                    grid(k, m).Value = decodeCtrlData(temp1, False)
                Next k
            Next m

            x = frmEthernet.WritePwm(myIndex)

        End If

    End Sub
    ''' <summary>
    ''' Converts a display value to an ECU byte, stores it at (col, row) of the table and shows the
    ''' decoded byte in the cell. The grid therefore shows the quantised value that was stored, not
    ''' the value typed. Returns the stored byte.
    ''' </summary>
    Private Function adjustPwmArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Byte

        Dim temp As Byte

        temp = ClosedLoopPwmToEcuUnitsByte(value, False)

        engineData.pwm(myIndex).array(col, row) = temp

        grid(col, row).Value = decodeCtrlData(temp, False)

        Return temp

    End Function
    ''' <summary>
    ''' Computes the bounding rectangle of the main grid's selected cells. It starts from the first
    ''' selected cell and widens the bounds for each other cell. For example, cells at (col 2, row
    ''' 1) and (col 4, row 3) give rows 1–3 and columns 2–4. With nothing selected, the previous
    ''' bounds are left as they were.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion()
        Dim i As Integer, k As Integer, m As Integer, n As Integer

        k = grid.GetCellCount(DataGridViewElementStates.Selected)

        If k <> 0 Then
            selectedRowMax = grid.SelectedCells(0).RowIndex
            selectedRowMin = grid.SelectedCells(0).RowIndex
            selectedColMax = grid.SelectedCells(0).ColumnIndex
            selectedColMin = grid.SelectedCells(0).ColumnIndex

            If k >= 2 Then
                For i = 1 To k - 1
                    m = grid.SelectedCells(i).RowIndex
                    n = grid.SelectedCells(i).ColumnIndex

                    If selectedRowMax < m Then selectedRowMax = m
                    If selectedRowMin > m Then selectedRowMin = m

                    If selectedColMax < n Then selectedColMax = n
                    If selectedColMin > n Then selectedColMin = n

                Next i
            End If

        End If

    End Sub
    ''' <summary>
    ''' Row bounds only, since the x axis sits in a single column. Column bounds keep whatever an
    ''' earlier call left in them.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()
        Dim i As Integer, k As Integer, m As Integer

        k = xGrid.GetCellCount(DataGridViewElementStates.Selected)

        If k <> 0 Then
            selectedRowMax = xGrid.SelectedCells(0).RowIndex
            selectedRowMin = xGrid.SelectedCells(0).RowIndex

            If k >= 2 Then
                For i = 1 To k - 1
                    m = xGrid.SelectedCells(i).RowIndex
                    If selectedRowMax < m Then selectedRowMax = m
                    If selectedRowMin > m Then selectedRowMin = m
                Next i
            End If
        End If

    End Sub
    ''' <summary>
    ''' Column bounds only, for the single-row y axis. Row bounds are left untouched.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionY()
        Dim i As Integer, k As Integer, m As Integer

        k = yGrid.GetCellCount(DataGridViewElementStates.Selected)

        If k <> 0 Then
            selectedColMax = yGrid.SelectedCells(0).ColumnIndex
            selectedColMin = yGrid.SelectedCells(0).ColumnIndex

            If k >= 2 Then
                For i = 1 To k - 1
                    m = yGrid.SelectedCells(i).ColumnIndex
                    If selectedColMax < m Then selectedColMax = m
                    If selectedColMin > m Then selectedColMin = m
                Next i
            End If
        End If

    End Sub

    ''' <summary>
    ''' Linear smoothing of the current selection, chosen by gridWithFocus. For the x-axis and
    ''' y-axis grids this runs the same code as SmoothR and SmoothC.
    ''' </summary>
    Public Sub Smooth()
        Dim res As Boolean, i As Integer, temp As Byte

        Select Case gridWithFocus
            Case 0
                MsgBox("No grid")

            Case 1

                FindMaxMinSelectedRegion()

                ' A single row or a single column is interpolated between its two end cells. A
                ' block first has its top and bottom rows interpolated, and then each column is
                ' interpolated between those already-smoothed edges. This fills the interior from
                ' all four sides.
                If selectedRowMax = selectedRowMin Then
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                ElseIf selectedColMax = selectedColMin Then
                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
                Else


                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)

                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)

                    ' Column passes run only when at least one row lies between the top and bottom
                    ' rows. With two adjacent rows, the two row passes have already set every
                    ' cell.
                    If selectedRowMin + 1 < selectedRowMax Then
                        For i = selectedColMin To selectedColMax
                            SmoothCol(i, selectedRowMin, selectedRowMax)
                        Next i
                    End If
                End If

                ' Sends the whole table after smoothing and then refreshes the form text through
                ' UpdateText.
                res = frmEthernet.WritePwm(myIndex)

                UpdateText()


            Case 2
                FindMaxMinSelectedRegionX()
                SmoothX(selectedRowMin, selectedRowMax)

                res = frmEthernet.WritePwm(myIndex)

                UpdateText()

            Case 3
                FindMaxMinSelectedRegionY()
                SmoothY(selectedColMin, selectedColMax)

                res = frmEthernet.WritePwm(myIndex)

                UpdateText()

            ' The myGrid branches call SmoothGrid and make no WritePwm or UpdateText call here.
            Case 4
                FindMaxMinSelectedRegionMyGrid(0)
                SmoothGrid(selectedColMin, selectedColMax, 0)

            Case 5
                FindMaxMinSelectedRegionMyGrid(1)
                SmoothGrid(selectedColMin, selectedColMax, 1)

            Case Else
                MsgBox("Unknown ")

        End Select

    End Sub
    ''' <summary>
    ''' Smooths each selected row of the main grid on its own, between that row's first and last
    ''' selected columns. It does not smooth across rows. Codes 4 and 5 do nothing.
    ''' </summary>
    Public Sub SmoothR()
        Dim res As Boolean, i As Integer, temp As Byte

        Select Case gridWithFocus
            Case 0
                MsgBox("No grid")

            Case 1
                FindMaxMinSelectedRegion()

                For i = selectedRowMin To selectedRowMax
                    SmoothRow(i, selectedColMin, selectedColMax)
                Next i

                res = frmEthernet.WritePwm(myIndex)

                UpdateText()


            Case 2
                FindMaxMinSelectedRegionX()
                SmoothX(selectedRowMin, selectedRowMax)

                res = frmEthernet.WritePwm(myIndex)

                UpdateText()

            Case 3 ''y axis
                FindMaxMinSelectedRegionY()
                SmoothY(selectedColMin, selectedColMax)

                res = frmEthernet.WritePwm(myIndex)

                UpdateText()

            Case 4

            Case 5


            Case Else
                MsgBox("Unknown ")

        End Select

    End Sub
    ''' <summary>
    ''' Smooths each selected column of the main grid on its own, between its top and bottom rows.
    ''' The myGrid grids are handled as in Smooth.
    ''' </summary>
    Public Sub SmoothC()
        Dim res As Boolean, i As Integer, temp As Byte

        Select Case gridWithFocus
            Case 0
                MsgBox("No grid")

            Case 1
                FindMaxMinSelectedRegion()

                For i = selectedColMin To selectedColMax
                    SmoothCol(i, selectedRowMin, selectedRowMax)
                Next i

                res = frmEthernet.WritePwm(myIndex)

                UpdateText()


            Case 2
                FindMaxMinSelectedRegionX()
                SmoothX(selectedRowMin, selectedRowMax)

                res = frmEthernet.WritePwm(myIndex)

                UpdateText()

            Case 3 ''y axis
                FindMaxMinSelectedRegionY()
                SmoothY(selectedColMin, selectedColMax)

                res = frmEthernet.WritePwm(myIndex)

                UpdateText()

            Case 4
                FindMaxMinSelectedRegionMyGrid(0)
                SmoothGrid(selectedColMin, selectedColMax, 0)

            Case 5
                FindMaxMinSelectedRegionMyGrid(1)
                SmoothGrid(selectedColMin, selectedColMax, 1)


            Case Else
                MsgBox("Unknown ")

        End Select

    End Sub
    ''' <summary>
    ''' Linear interpolation down one column. Both end values are read from the cells before the
    ''' loop, so overwriting the cells does not change the slope. Example: row 2 = 10 and row 6 = 30
    ''' give a step of 5, so rows 2–6 become 10, 15, 20, 25, 30, each quantised by adjustPwmArray.
    ''' If rowMin equals rowMax, nothing changes.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim v1, v2, vd As Single, i As Integer
        Dim c As Integer

        c = rowMax - rowMin

        If c <> 0 Then
            v1 = grid(col, rowMax).Value
            v2 = grid(col, rowMin).Value
            vd = (v1 - v2) / c

            For i = rowMin To rowMax
                v1 = v2 + vd * (i - rowMin)
                adjustPwmArray(v1, col, i)
            Next i

        End If

    End Sub
    ''' <summary>
    ''' The same interpolation along one row, between colMin and colMax.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim v1, v2, vd As Single, i As Integer
        Dim c As Integer

        c = colMax - colMin

        If c <> 0 Then
            v1 = grid(colMax, row).Value
            v2 = grid(colMin, row).Value
            vd = (v1 - v2) / c

            For i = colMin To colMax
                v1 = v2 + vd * (i - colMin)
                adjustPwmArray(v1, i, row)
            Next i

        End If

    End Sub
    ''' <summary>
    ''' Interpolates x-axis breakpoints held in column 0 of xGrid, from rowMin to rowMax. It passes
    ''' True where SmoothY passes False, and its last argument is True, whereas the edit handlers
    ''' pass False.
    ''' </summary>
    Private Sub SmoothX(ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim v1, v2, vd As Single, i As Integer
        Dim c As Integer

        c = rowMax - rowMin

        If c <> 0 Then
            v1 = xGrid(0, rowMax).Value
            v2 = xGrid(0, rowMin).Value
            vd = (v1 - v2) / c

            For i = rowMin To rowMax
                v1 = v2 + vd * (i - rowMin)
                adjustPwmXYArray(v1, i, True, True)
            Next i
        End If


    End Sub
    ''' <summary>
    ''' Interpolates y-axis breakpoints held in row 0 of yGrid, from colMin to colMax.
    ''' </summary>
    Private Sub SmoothY(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim v1, v2, vd As Single, i As Integer
        Dim c As Integer

        c = colMax - colMin

        If c <> 0 Then
            v1 = yGrid(colMax, 0).Value
            v2 = yGrid(colMin, 0).Value
            vd = (v1 - v2) / c


            For i = colMin To colMax
                v1 = v2 + vd * (i - colMin)
                adjustPwmXYArray(v1, i, False, True)
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Turns the cell white while editing and captures the selected row range for
    ''' xGrid_CellEndEdit.
    ''' </summary>
    Private Sub xGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles xGrid.CellBeginEdit

        xGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        FindMaxMinSelectedRegionX()

    End Sub
    ''' <summary>
    ''' Writes the entered axis value into each x-axis row selected at begin-edit and then sends the
    ''' table. Esc skips this, but the colour is still restored.
    ''' </summary>
    Private Sub xGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles xGrid.CellEndEdit

        Dim k As Integer, c As Color, res As Boolean
        Dim temp As Byte
        Dim v As Single

        If engineData.pwm(myIndex).enable > 0 Then
            c = axisColor
        Else
            c = DISABLE_COLOR
        End If

        xGrid(0, e.RowIndex).Style.BackColor = c

        If xGrid.myEscKeyPressedFlag = False Then

            Try
                ' If the conversion fails, the current breakpoint is decoded and parsed back. If
                ' that parse also fails, TryParse leaves v at 0.
                v = CType(xGrid(0, e.RowIndex).Value, Single)
            Catch
                Single.TryParse(decodeEcuData(engineData.pwm(myIndex).xArray(e.RowIndex), engineData.pwm(myIndex).xType), v)
            End Try

            temp = engineData.pwm(myIndex).xType

            For k = selectedRowMin To selectedRowMax
                adjustPwmXYArray(v, k, True, False)
                ' Each row in the range is shown the decoded value of the edited row's breakpoint,
                ' which adjustPwmXYArray has just set to the entered value.
                xGrid(0, k).Value = decodeEcuData(engineData.pwm(myIndex).xArray(e.RowIndex), temp)
            Next k

            res = frmEthernet.WritePwm(myIndex)

        End If

    End Sub
    ''' <summary>
    ''' Turns the cell white while editing and captures the selected column range for
    ''' yGrid_CellEndEdit.
    ''' </summary>
    Private Sub yGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles yGrid.CellBeginEdit

        yGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        FindMaxMinSelectedRegionY()

    End Sub
    ''' <summary>
    ''' Column counterpart of xGrid_CellEndEdit for the y axis, which sits in row 0 of yGrid.
    ''' </summary>
    Private Sub yGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles yGrid.CellEndEdit

        Dim k As Integer, c As Color, res As Boolean, temp As Byte, v As Single

        If engineData.pwm(myIndex).enable > 0 Then
            c = axisColor
        Else
            c = DISABLE_COLOR
        End If

        yGrid(e.ColumnIndex, 0).Style.BackColor = c

        If yGrid.myEscKeyPressedFlag = False Then

            Try
                v = CType(yGrid(e.ColumnIndex, 0).Value, Single)
            Catch
                Single.TryParse(decodeEcuData(engineData.pwm(myIndex).yArray(e.ColumnIndex), engineData.pwm(myIndex).yType), v)
            End Try

            temp = engineData.pwm(myIndex).yType

            ' Every column in the range gets the entered value. Each cell then shows the decoded
            ' value of the edited column's breakpoint.
            For k = selectedColMin To selectedColMax
                adjustPwmXYArray(v, k, False, False)
                yGrid(k, 0).Value = decodeEcuData(engineData.pwm(myIndex).yArray(e.ColumnIndex), temp)
            Next k

            res = frmEthernet.WritePwm(myIndex)

        End If

    End Sub


End Class
