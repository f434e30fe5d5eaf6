' Edits the closed-loop settings of the PWM output engineData.pwm(myIndex): it refreshes the
' closed-loop type list and graph captions, and it lets the user edit one-row grids where grid
' index 0 holds the feed-forward PWM values and any other index holds the four-entry reference
' axis. A grid edit runs in order: begin-edit stores the selected block's bounds in the shared
' selectedRow/Col fields, end-edit applies the typed value to each selected column, and
' adjustFFArray converts it to an ECU byte, stores it and redraws the cell. After these edits, the
' change goes to the ECU through frmEthernet.WritePwm.
#Region "Imported Namespaces"

Imports welmeLin.frmGlobal

#End Region

Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form


#Region "Class Variables"

#End Region

    Private Sub updateNames()
        Dim i, n As Integer
        Dim s As String
        Dim b As Byte
        
        ' Does nothing while setupFlag is set.
        If Not setupFlag Then
            With ctrlType
                .Items.Clear()
                For i = 0 To UBound(frmGlobal.pwmClosedLoopTypeArray)
                    n = i
                    ' Indices from USER_1 to USER_8 show the user's analog channel names instead
                    ' of the fixed list text, so the list position still matches the
                    ' closedLoopType value.
                    If Not ((n >= frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1) AndAlso (n <= frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_8)) Then 
                        .Items.Add(frmGlobal.pwmClosedLoopTypeArray(i))
                    Else
                        ' For example, index USER_1+2 reads analogChannelName(2).
                        .Items.Add(frmGlobal.engineData.analogChannelName((i - frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1)).nameString)
                    End If
                Next
            End With
            ' The list is rebuilt in closedLoopType order, so the stored type can be used directly
            ' as the selected index.
            ctrlType.SelectedIndex = engineData.pwm(myIndex).closedLoopType
            
            ' closed-loop graph
            
            s = ""
            ' When closed loop is off, the graph shows duty cycle; otherwise the caption names the
            ' feedback input picked by closedLoopType.
            If (engineData.pwm(myIndex).closedLoopFlag = False) Then
                s = "PWM Duty Cycle (%)"
            Else
                Select Case engineData.pwm(myIndex).closedLoopType
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_1
                        s = "Analog #1 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_2
                        s = "Analog #2 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_3
                        s = "Analog #3 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_4
                        s = "Analog #4 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_5
                        s = "Analog #5 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_6
                        s = "Analog #6 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_7
                        s = "Analog #7 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_8
                        s = "Analog #8 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_USER_1
                        s = engineData.analogChannelName(0).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_2
                        s = engineData.analogChannelName(1).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_3
                        s = engineData.analogChannelName(2).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_4
                        s = engineData.analogChannelName(3).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_5
                        s = engineData.analogChannelName(4).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_6
                        s = engineData.analogChannelName(5).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_7
                        s = engineData.analogChannelName(6).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_8
                        s = engineData.analogChannelName(7).nameString
                    Case PWM_CLOSED_LOOP_TYPE_AIR
                        s = "Air Temp (" & realTimeData.air.unit & ")"
                    Case PWM_CLOSED_LOOP_TYPE_WATER
                        s = "Water Temp (" & realTimeData.water.unit & ")"
                    Case PWM_CLOSED_LOOP_TYPE_TPS
                        s = "TPS (%)"
                    Case PWM_CLOSED_LOOP_TYPE_MAP
                        s = "MAP (" & Trim(realTimeData.map.unit) & ")"
                    Case PWM_CLOSED_LOOP_TYPE_RPM
                        s = "RPM"
                    Case Else
                        s = "Unknown"
                End Select
            End If
            
            ' The same caption labels both the graph frame and the desired-value frame.
            frame(0).Text = s
            myFrame(1).Text = "Desired Value: " & s

            
        End If
    End Sub

#Region "Grid Stuff"

    Private Sub myGridBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim index As Integer

        ' The grid's Tag holds its index into myGrid, which picks the feed-forward array (0) or
        ' the reference axis (other).
        index = CType(sender, MyOtherDataGridView).Tag

        ' The cell turns white while it is being edited; end-edit restores its colour.
        myGrid(index)(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        ' Stores the bounds of the selection now, because myGridEndEdit writes the value across
        ' that block.
        FindMaxMinSelectedRegionMyGrid(index)
    End Sub

    Private Sub myGridEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim index As Integer
        Dim c As Color
        Dim value As Single
        Dim row As Integer
        Dim column, i As Integer
        Dim resp As Boolean
        Dim temp As Single
        Dim myGrid1 As MyOtherDataGridView


        index = CType(sender, MyOtherDataGridView).Tag


        ' Active colours apply only when the output is enabled and in closed loop; otherwise the
        ' cell gets DISABLE_COLOR.
        If CBool(engineData.pwm(myIndex).enable) And CBool(engineData.pwm(myIndex).closedLoopFlag) Then
            If index = 0 Then
                c = myGridColor
            Else
                c = myAxisColor
            End If
        Else
            c = DISABLE_COLOR
        End If

        myGrid1 = myGrid(index)
        myGrid1(e.ColumnIndex, e.RowIndex).Style.BackColor = c


        ' If Esc cancelled the edit, nothing is stored or sent.
        If Not myGrid1.myEscKeyPressedFlag Then
            Try
                value = CSng(myGrid1(e.ColumnIndex, e.RowIndex).Value)
            Catch
                If index = 0 Then
                    ' If the text does not convert to a number, the stored byte is converted back
                    ' to display units, so the old value is written again.
                    value = EcuUnitsToClosedLoopPwmByte(engineData.pwm(myIndex).feedForwardPwmArray(e.ColumnIndex), True)
                Else
                    value = EcuUnitsToClosedLoopPwmByte(engineData.pwm(myIndex).feedForwardRefArray(e.ColumnIndex), False)
                End If
            End Try

            ' Each selected column gets the same value, and adjustFFArray always writes row 0, so
            ' the row bounds only repeat the column writes.
            For row = selectedRowMin To selectedRowMax
                For column = selectedColMin To selectedColMax
                    temp = adjustFFArray(value, column, index, False)

                Next
            Next
            resp = frmEthernet.WritePwm(myIndex)

        End If


        myGrid1 = Nothing
    End Sub

    Private Sub FindMaxMinSelectedRegionMyGrid(ByVal index As Byte)
        Dim r1, c1 As Integer
        Dim n, i As Integer
        Dim myGrid1 As MyOtherDataGridView


        myGrid1 = myGrid(index)
        ' With no selected cells, the selectedRow/Col bounds keep their earlier values.
        n = myGrid1.GetCellCount(DataGridViewElementStates.Selected)

        If n <> 0 Then
            selectedRowMax = myGrid1.SelectedCells(0).RowIndex
            selectedRowMin = myGrid1.SelectedCells(0).RowIndex
            selectedColMax = myGrid1.SelectedCells(0).ColumnIndex
            selectedColMin = myGrid1.SelectedCells(0).ColumnIndex
            If n >= 2 Then
                ' Widens a bounding box from the first cell; for example, cells at columns 1 and 3
                ' give selectedColMin 1 and selectedColMax 3.
                For i = 1 To n - 1
                    r1 = myGrid1.SelectedCells(i).RowIndex
                    c1 = myGrid1.SelectedCells(i).ColumnIndex
                    If selectedRowMax < r1 Then selectedRowMax = r1
                    If selectedRowMin > r1 Then selectedRowMin = r1
                    If selectedColMax < c1 Then selectedColMax = c1
                    If selectedColMin > c1 Then selectedColMin = c1
                Next
            End If

        End If
        myGrid1 = Nothing
    End Sub

    Private Function adjustFFArray(ByVal value As Single, ByVal col As Integer, ByVal index As Byte, ByVal doNotCheck As Boolean) As Byte
        Dim flag As Boolean
        Dim b As Byte

        flag = False
        ' Feed-forward PWM entries are stored without any order check.
        If index = 0 Then 
            b = ClosedLoopPwmToEcuUnitsByte(value, True)
            engineData.pwm(myIndex).feedForwardPwmArray(col) = b
            myGrid(index)(col, 0).Value = decodeCtrlData(b, True)
        Else
            b = ClosedLoopPwmToEcuUnitsByte(value, False)
            ' Each of the four reference entries must stay strictly between its neighbours; for
            ' example, with refs 10,20,30,40, setting column 1 to 30 fails because 30 >= ref(2).
            If col = 0 Then
                If b >= engineData.pwm(myIndex).feedForwardRefArray(1) Then flag = True
            Else
                If col = 3 Then
                    If b <= engineData.pwm(myIndex).feedForwardRefArray(2) Then flag = True
                End If
                If col = 1 Then
                    If b <= engineData.pwm(myIndex).feedForwardRefArray(0) Or b >= engineData.pwm(myIndex).feedForwardRefArray(2) Then flag = True
                End If
                If col = 2 Then
                    If b <= engineData.pwm(myIndex).feedForwardRefArray(1) Or b >= engineData.pwm(myIndex).feedForwardRefArray(3) Then flag = True
                End If
            End If

            ' Callers that fill the whole axis at once pass doNotCheck, because the neighbours are
            ' still being replaced.
            If doNotCheck Then flag = False
            If Not flag Then
                engineData.pwm(myIndex).feedForwardRefArray(col) = b
                ' The cell shows the decoded byte, so it reflects the value after conversion
                ' rounding.
                myGrid(index)(col, 0).Value = decodeCtrlData(b, False)
            Else
                frmMain.myMsgBox("axis must be increasing!", myMsgBoxType.Critical)
                ' On rejection the array is left unchanged and UpdateText redraws the grid.
                UpdateText()
            End If
        End If
        ' Returns the converted byte even when the write was rejected.
        Return b
    End Function

    Private Sub SmoothGrid(ByVal colMin As Integer, ByVal colMax As Integer, ByVal index As Integer)
        Dim i As Integer
        Dim value As Single
        Dim n As Integer
        Dim slope, temp1, temp2 As Single


        ' With a single column (n = 0), nothing changes.
        n = colMax - colMin
        If n <> 0 Then
            temp1 = CSng(myGrid(index)(colMax, 0).Value)
            temp2 = CSng(myGrid(index)(colMin, 0).Value)


            ' Linear interpolation between the two end cells; for example, columns 0..3 holding 10
            ' and 40 give a slope of 10 and values 10,20,30,40.
            slope = (temp1 - temp2) / n

            For i = colMin To colMax
                temp1 = temp2 + slope * (i - colMin)
                ' Checks are skipped because the intermediate values are written in turn over the
                ' old ones.
                adjustFFArray(temp1, i, index, True)
            Next

        End If

    End Sub

    Private Sub afbutton1Click(sender As Object, e As EventArgs)
        Dim i, index As Integer
        Dim n As Integer
        Dim value, slope, val1, val2, temp As Single
        Dim temp1, temp2 As Single

        index = CType(sender, Button).Tag
        ' afText1(0) is the maximum and afText1(1) the minimum; the fill runs only when the
        ' minimum is strictly lower.
        val2 = Convert.ToSingle(afText1(1).SingleValue)
        val1 = Convert.ToSingle(afText1(0).SingleValue)
        If val2 < val1 Then
            n = 3
            temp1 = val1  ' x2 = max
            temp2 = val2

            slope = (temp1 - temp2) / n
            ' Spreads the four reference points evenly from min to max; for example, min 40 and
            ' max 100 give 40,60,80,100.
            For i = 0 To 3
                temp1 = temp2 + slope * i
                adjustFFArray(temp1, i, 1, True)
            Next
            ' The grid is redrawn before the new axis is sent.
            UpdateText()


            frmEthernet.WritePwm(myIndex)
        Else
            ' Equal values are rejected too, because they would give a flat axis.
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If

    End Sub
#End Region

    Private Sub advancedDisabletextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim temp As Byte

        If Not setupFlag Then
            temp = PwmToEcuUnits(Convert.ToSingle(advancedDisableText.SingleValue))
            ' The ECU is written only when the converted byte differs, so leaving the field
            ' unchanged sends nothing.
            If temp <> engineData.pwm(myIndex).disableValue Then
                engineData.pwm(myIndex).disableValue = temp
                frmEthernet.WritePwm(myIndex)
            End If
        End If
    End Sub
End Class
