' Edits the idle air control settings held in engineData and sends every accepted change to the
' ECU with frmEthernet.WriteIdle(False). Table editing fills grid cells through adjustArray,
' either as straight-line ramps between two typed bounds or by smoothing a selected region between
' its end cells. The grid is picked by the shared gridWithFocus value, and the selection bounds
' come from FindMaxMinSelectedRegion. The handlers shown return early while setupFlag is True, so
' filling controls from engineData does not write back; most of them convert the control value to
' ECU units and write only when it differs from the stored value. The bump and adaptive tabs are
' built in code, and each control's Tag holds its array index so one shared handler can tell them
' apart.
Partial Public Class frmIac
    Inherits Form

    ''' <summary>
    ''' Fills a whole table with an evenly spaced ramp between two bounds typed into a pair of
    ''' afText boxes. The button's Tag, 0 to 3, picks both the text box pair and the grid id handed
    ''' to adjustArray.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim idx As Integer = CInt(DirectCast(sender, Button).Tag)
        Dim cellWidth As Single
        Dim myNumber As Integer
        Dim myValue As Single
        Dim [myBase] As Single
        Dim myStart As Single
        Dim myStop As Single
        ' Tags 0 and 1 share text boxes 0 and 1, tag 2 uses boxes 2 and 3, and tag 3 uses boxes 4
        ' and 5.
        Select Case idx
            Case 0
                myStop = afText(1).SingleValue
                myStart = afText(0).SingleValue
            Case 1
                myStop = afText(1).SingleValue
                myStart = afText(0).SingleValue
            Case 2
                myStop = afText(3).SingleValue
                myStart = afText(2).SingleValue
            Case 3
                myStop = afText(5).SingleValue
                myStart = afText(4).SingleValue
        End Select
        ' The ramp runs only when the second box of the pair holds the lower value. A Tag outside
        ' 0 to 3 leaves both values at 0, so it always falls through to the message.
        If myStop < myStart Then
            Select Case idx
                Case 0
                    ' Grid 2 gets 4 cells down column 0 that run from the first box to the second.
                    ' For example, 100 and 40 give cellWidth (40 - 100) / 3 = -20, so the cells
                    ' get 100, 80, 60 and 40.
                    myNumber = 3
                    myValue = myStop
                    [myBase] = myStart
                    cellWidth = (myValue - [myBase]) / myNumber
                    For i As Integer = 0 To myNumber
                        myValue = [myBase] + cellWidth * i
                        adjustArray(myValue, 0, i, 2, False)
                    Next
                Case 1
                    ' Grids 3, 6 and 8 get 8 cells along row 0 that rise from the second box to
                    ' the first. For example, 2 and 10 give cellWidth 8 / 7, about 1.143, so the
                    ' cells run 2, 3.143 and so on up to 10 at i = 7.
                    myNumber = 7
                    myValue = myStart
                    [myBase] = myStop
                    cellWidth = (myValue - [myBase]) / myNumber
                    For i As Integer = 0 To myNumber
                        myValue = [myBase] + cellWidth * i
                        adjustArray(myValue, i, 0, 3, False)
                    Next
                Case 2
                    myNumber = 7
                    myValue = myStart
                    [myBase] = myStop
                    cellWidth = (myValue - [myBase]) / myNumber
                    For i As Integer = 0 To myNumber
                        myValue = [myBase] + cellWidth * i
                        adjustArray(myValue, i, 0, 6, False)
                    Next
                Case 3
                    myNumber = 7
                    myValue = myStart
                    [myBase] = myStop
                    cellWidth = (myValue - [myBase]) / myNumber
                    For i As Integer = 0 To myNumber
                        myValue = [myBase] + cellWidth * i
                        adjustArray(myValue, i, 0, 8, False)
                    Next
            End Select
            ' The write comes after the loop, so one WriteIdle call sends all cells that
            ' adjustArray changed.
            frmEthernet.WriteIdle(False)
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If
    End Sub

    Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub
    ''' <summary>
    ''' Smooths the selected cells of the focused grid by linear interpolation between the
    ''' selection's end cells, then sends the result and reloads the form. gridWithFocus 0 and
    ''' unknown ids show a message and send nothing.
    ''' </summary>
    Public Sub Smooth()
        Dim continueFlag As Boolean = True
        Select Case gridWithFocus
            Case 0
                continueFlag = False
                MsgBox("No grid")
            Case 1
                ' FindMaxMinSelectedRegion fills the shared selectedRowMin/Max and
                ' selectedColMin/Max fields that the calls below read.
                FindMaxMinSelectedRegion(parkGrid)
                If selectedRowMax = selectedRowMin Then
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax, parkGrid)
                ElseIf selectedColMax = selectedColMin Then
                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax, parkGrid)
                Else
                    ' For a block selection, the top and bottom rows are smoothed first. Each
                    ' column is then interpolated between its cells in those two rows.
                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax, parkGrid)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax, parkGrid)
                    ' With only two rows there is no cell between the edge rows, so the column
                    ' pass is skipped.
                    If selectedRowMin + 1 < selectedRowMax Then
                        For i As Integer = selectedColMin To selectedColMax
                            SmoothCol(i, selectedRowMin, selectedRowMax, parkGrid)
                        Next
                    Else
                        'no rows in the middle
                    End If
                End If
            ' These grids hold a single row, so only row 0 is smoothed across the selected
            ' columns.
            Case 7 ' ignCompGrid
                FindMaxMinSelectedRegion(ignCompGrid)
                SmoothRow(0, selectedColMin, selectedColMax, ignCompGrid)
            Case 6 ' ignTargetGrid
                FindMaxMinSelectedRegion(ignTargetGrid)
                SmoothRow(0, selectedColMin, selectedColMax, ignTargetGrid)
            Case 5
                FindMaxMinSelectedRegion(startPositionGrid)
                SmoothRow(0, selectedColMin, selectedColMax, startPositionGrid)
            Case 4
                FindMaxMinSelectedRegion(targetRpmgrid)
                SmoothRow(0, selectedColMin, selectedColMax, targetRpmgrid)
            ' The load grid holds a single column, so it is smoothed down column 0 across the
            ' selected rows.
            Case 2
                FindMaxMinSelectedRegion(loadGrid)
                SmoothCol(0, selectedRowMin, selectedRowMax, loadGrid)
            Case 3
                FindMaxMinSelectedRegion(tempGrid)
                SmoothRow(0, selectedColMin, selectedColMax, tempGrid)
            Case 9
                FindMaxMinSelectedRegion(fuelCompGrid)
                SmoothRow(0, selectedColMin, selectedColMax, fuelCompGrid)
            Case 8
                FindMaxMinSelectedRegion(fuelPositionGrid)
                SmoothRow(0, selectedColMin, selectedColMax, fuelPositionGrid)
            Case 10
                FindMaxMinSelectedRegion(minPositionGrid)
                SmoothRow(0, selectedColMin, selectedColMax, minPositionGrid)
            Case 11
                FindMaxMinSelectedRegion(maxPositionGrid)
                SmoothRow(0, selectedColMin, selectedColMax, maxPositionGrid)
            Case Else
                continueFlag = False
                MsgBox("Unknown ")
        End Select
        ' Only a known grid reaches here, so the write and reload are skipped after a message.
        If continueFlag = True Then
            frmEthernet.WriteIdle(False)
            loadData()
        End If
    End Sub
    ''' <summary>
    ''' Rewrites the cells from rowMin to rowMax of one column as a straight line between the two
    ''' end cells. For example, values 10 at row 2 and 22 at row 5 give total 3 and cellWidth 4, so
    ''' the rows get 10, 14, 18 and 22. The end cells are rewritten with their own values.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer, ByVal myGrid As simpleGrid)
        Dim total As Integer = rowMax - rowMin
        ' A one-row span has no cells to interpolate, and going on would divide by zero.
        If total = 0 Then Exit Sub
        Dim cellWidth As Single
        Dim start As Single
        Dim stop1 As Single
        stop1 = CSng(myGrid(col, rowMax).Value)
        start = CSng(myGrid(col, rowMin).Value)
        cellWidth = (stop1 - start) / total
        For i As Integer = rowMin To rowMax
            stop1 = start + cellWidth * (i - rowMin)
            ' The target passed to adjustArray is gridWithFocus, not myGrid; myGrid is read only
            ' for the two end values.
            adjustArray(stop1, col, i, gridWithFocus, False)
        Next
    End Sub
    ''' <summary>
    ''' Same interpolation as SmoothCol, but along one row from colMin to colMax, again writing
    ''' through gridWithFocus.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByVal myGrid As simpleGrid)
        Dim total As Integer = colMax - colMin
        If total = 0 Then Exit Sub
        Dim cellWidth As Single
        Dim start As Single
        Dim stop1 As Single
        stop1 = CSng(myGrid(colMax, row).Value)
        start = CSng(myGrid(colMin, row).Value)
        cellWidth = (stop1 - start) / total
        For i As Integer = colMin To colMax
            stop1 = start + cellWidth * (i - colMin)
            adjustArray(stop1, i, row, gridWithFocus, False)
        Next
    End Sub
    ''' <summary>
    ''' Maps the checkbox to 0 or 1 in iacIgnCompEnable, then refreshes dependent controls through
    ''' UpdateEnable.
    ''' </summary>
    Private Sub ignCompEnableCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = True Then
            Exit Sub
        End If
        Dim value As Byte
        If ignCompEnable.Checked = True Then
            value = 1
        Else
            value = 0
        End If
        ' Comparing with the stored value avoids a redundant write when the box is set to the
        ' state it already holds.
        If value <> engineData.iacIgnCompEnable Then
            engineData.iacIgnCompEnable = value
            frmEthernet.WriteIdle(False)
            UpdateEnable()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the disable controls from engineData. Visibility and condition items change only
    ''' outside setup, but the selections and the threshold text are always loaded.
    ''' </summary>
    Private Sub setupDisable()
        Dim j As Single
        Debug.Print("setupDisable " & setupFlag & "channel " & engineData.iacDisableChannel)
        If setupFlag = False Then
            If engineData.iacDisableChannel = IAC_DISABLE_CHANNEL_NONE Then
                disableCondition.Visible = False
                disableTextBox.Visible = False
                disableLabel(1).Visible = False
            Else
                disableLabel(1).Visible = True
                disableCondition.Visible = True
                ' Channels above the last digital input are compared against a threshold typed in
                ' disableTextBox. Digital channels only choose between on and off.
                If engineData.iacDisableChannel > IAC_DISABLE_CHANNEL_DIGITAL_IN_7 Then
                    disableTextBox.Visible = True
                    disableCondition.Items.Clear()
                    disableCondition.Items.Add("is Greater Than")
                    disableCondition.Items.Add("is Less Than")
                Else
                    disableTextBox.Visible = False
                    disableCondition.Items.Clear()
                    disableCondition.Items.Add("is On")
                    disableCondition.Items.Add("is Off")
                End If
                Select Case engineData.iacDisableChannel
                    ' Analog thresholds are volts from 0 to 5 shown with two decimals. Frequency
                    ' thresholds run 0 to 6000 with one decimal. Any other channel keeps the box's
                    ' previous limits and format.
                    Case IAC_DISABLE_CHANNEL_ANALOG_1 To IAC_DISABLE_CHANNEL_ANALOG_8
                        With disableTextBox
                            .myMinValue = 0
                            .myMaxValue = 5
                            .myFormat = "F2"
                        End With
                    Case IAC_DISABLE_CHANNEL_FREQ_1 To IAC_DISABLE_CHANNEL_FREQ_4
                        With disableTextBox
                            .myMinValue = 0
                            .myMaxValue = 6000
                            .myFormat = "F1"
                        End With
                End Select
            End If
            ' The five-wire port option is shown only for the star IAC type.
            If engineData.iacType = IAC_TYPE_STAR Then
                fiveWirePortCheckBox.Visible = True
            Else
                fiveWirePortCheckBox.Visible = False
            End If
        End If
        ' The combo indexes are the stored byte values themselves, so item order in disableChannel
        ' and disableCondition must match the channel and condition numbering.
        disableChannel.SelectedIndex = engineData.iacDisableChannel
        disableCondition.SelectedIndex = engineData.iacDisableCondition

        ' The stored value is decoded as a frequency from the first frequency channel upward, and
        ' as volts below it, even when the text box is hidden.
        If engineData.iacDisableChannel >= IAC_DISABLE_CHANNEL_FREQ_1 Then
            j = EcuUnitsToFrequency(engineData.iacDisableValue)
        Else
            j = EcuUnitsToVolts(engineData.iacDisableValue)
        End If
        ' The text is formatted with whatever myFormat the box holds at this point.
        disableTextBox.Text = j.ToString(disableTextBox.myFormat)
    End Sub
    Private Sub disableConditionSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = True Then
            Exit Sub
        End If
        Dim value As Byte = CByte(disableCondition.SelectedIndex)
        ' setupDisable assigns SelectedIndex from engineData. Any change event that assignment
        ' raises finds the values equal and stops here, so it neither writes again nor loops.
        If value <> engineData.iacDisableCondition Then
            engineData.iacDisableCondition = value
            frmEthernet.WriteIdle(False)
            setupDisable()
        End If
    End Sub
    ''' <summary>
    ''' Changing the channel reruns setupDisable, which swaps the condition wording and threshold
    ''' limits for the new channel kind.
    ''' </summary>
    Private Sub disableChannelSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = True Then
            Exit Sub
        End If
        Dim value As Byte = CByte(disableChannel.SelectedIndex)
        If value <> engineData.iacDisableChannel Then
            engineData.iacDisableChannel = value
            frmEthernet.WriteIdle(False)
            setupDisable()
        End If
    End Sub
    ''' <summary>
    ''' Converts the typed threshold to ECU units with the same frequency-or-volts split that
    ''' setupDisable uses to display it.
    ''' </summary>
    Private Sub disableTextBoxLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = True Then
            Exit Sub
        End If
        Dim j As Single = disableTextBox.myValue
        Dim value As Short
        If engineData.iacDisableChannel >= IAC_DISABLE_CHANNEL_FREQ_1 Then
            value = frequencyToEcuUnits(j)
        Else
            value = CShort(VoltsToEcuUnits(j, 5))
        End If
        If value <> engineData.iacDisableValue Then
            engineData.iacDisableValue = value
            frmEthernet.WriteIdle(False)
            ' setupDisable rewrites the text from the stored units, so the box shows the value as
            ' the ECU holds it after conversion.
            setupDisable()
        End If
    End Sub

    ''' <summary>
    ''' Stores the five-wire flag as 0 or 1. fixDigitalOutputs runs before the write, and every
    ''' other form is refreshed last.
    ''' </summary>
    Private Sub fiveWirePortCheckBox_CheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = True Then
            Exit Sub
        End If
        Dim value As Byte
        If fiveWirePortCheckBox.Checked = True Then
            value = 1
        Else
            value = 0
        End If
        If value <> engineData.iacFiveWireUserOtherPortsFlag Then
            engineData.iacFiveWireUserOtherPortsFlag = value
            fixDigitalOutputs()
            frmEthernet.WriteIdle(False)
            UpdateEnable()
            frmGlobal.updateAllFormsWithDigitalOutputs()
        End If
    End Sub

    ''' <summary>
    ''' Creates the bump tab controls in code. Tags hold array indexes for the shared handlers, and
    ''' layout is stacked labels with inputs at a fixed indent.
    ''' </summary>
    Private Sub configureBumpTab()
        Const combobox_indent As Integer = 120
        ' The captions below fill indexes 0 to 4 of bumpLabel and bumpCheck, indexes 0 to 2 of
        ' bumpText, and indexes 0 and 1 of bumpCombo, so each array must be at least that large.
        For i As Integer = 0 To bumpLabel.GetUpperBound(0)
            bumpLabel(i) = New Label
            bumpTab.Controls.Add(bumpLabel(i))
            With bumpLabel(i)
                .AutoSize = True
            End With
        Next
        bumpLabel(0).Text = "Input Channel"
        bumpLabel(1).Text = "Output Channel"
        bumpLabel(2).Text = "Event Duration"
        bumpLabel(3).Text = "Fuel Compensation"
        bumpLabel(4).Text = "IAC Position"

        For i As Integer = 0 To bumpCheck.GetUpperBound(0)
            bumpCheck(i) = New CheckBox
            bumpTab.Controls.Add(bumpCheck(i))
            With bumpCheck(i)
                .AutoSize = True
                ' All bump checkboxes share bumpCheckedChanged, which tells them apart by Tag.
                AddHandler .CheckedChanged, AddressOf bumpCheckedChanged
                .Tag = i
            End With
        Next
        bumpCheck(0).Text = "Idle Bump Enable"
        bumpCheck(1).Text = "Invert"
        bumpCheck(2).Text = "Always On with Input"
        bumpCheck(3).Text = "Extra"
        bumpCheck(4).Text = "Invert"
        ' The fourth checkbox is created and placed beside the IAC position row but kept hidden.
        bumpCheck(3).Visible = False
        For i As Integer = 0 To bumpText.GetUpperBound(0)
            bumpText(i) = New MyTextBox
            bumpTab.Controls.Add(bumpText(i))
            With bumpText(i)
                .Width = 120
                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                AddHandler .LostFocus, AddressOf bumpTextLostFocus
            End With
        Next
        For i As Integer = 0 To bumpCombo.GetUpperBound(0)
            bumpCombo(i) = New MyComboBox
            bumpTab.Controls.Add(bumpCombo(i))
            With bumpCombo(i)
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Width = 120
                AddHandler .SelectedIndexChanged, AddressOf bumpSelectedIndexChanged
                .Tag = i
            End With
        Next
        ' Combo items follow the array order, so a combo's SelectedIndex is the position in
        ' IacBumpInputArray or IacBumpOutputArray.
        For i As Integer = 0 To IacBumpInputArray.GetUpperBound(0)
            bumpCombo(0).Items.Add(IacBumpInputArray(i))
        Next
        For i As Integer = 0 To IacBumpOutputArray.GetUpperBound(0)
            bumpCombo(1).Items.Add(IacBumpOutputArray(i))
        Next
        bumpCheck(0).Location = New Point(10, 20)
        bumpLabel(0).Location = New Point(bumpCheck(0).Left, bumpCheck(0).Bottom + 20)
        ' Each label sits 20 pixels below the previous label's bottom, starting under the enable
        ' checkbox.
        For i As Integer = 1 To bumpLabel.GetUpperBound(0)
            bumpLabel(i).Location = New Point((bumpLabel(i - 1).Left), (bumpLabel(i - 1).Bottom + 20))
        Next
        Dim k As Integer = combobox_indent
        ' Inputs are raised by LabelToTextBoxOffset so they line up with their labels: combos for
        ' the input and output rows, then text boxes for duration, fuel compensation and IAC
        ' position.
        bumpCombo(0).Location = New Point(k, bumpLabel(0).Top - LabelToTextBoxOffset)
        bumpCombo(1).Location = New Point(k, bumpLabel(1).Top - LabelToTextBoxOffset)
        bumpText(0).Location = New Point(k, bumpLabel(2).Top - LabelToTextBoxOffset)
        bumpText(1).Location = New Point(k, bumpLabel(3).Top - LabelToTextBoxOffset)
        bumpText(2).Location = New Point(k, bumpLabel(4).Top - LabelToTextBoxOffset)

        ' The checkbox column starts 20 pixels right of the combos, at 120 + 120 + 20 = 260. The
        ' two Invert boxes sit beside the input and output channel rows.
        k = bumpCombo(0).Right + 20
        bumpCheck(1).Location = New Point(k, bumpLabel(0).Top - LabelToTextBoxOffset)
        bumpCheck(2).Location = New Point(k, bumpLabel(2).Top - LabelToTextBoxOffset)
        bumpCheck(3).Location = New Point(k, bumpLabel(4).Top - LabelToTextBoxOffset)
        bumpCheck(4).Location = New Point(k, bumpLabel(1).Top - LabelToTextBoxOffset)

    End Sub
    ''' <summary>
    ''' Creates the adaptive tab: enable and lockout checkboxes, five labelled text boxes and a
    ''' reset button.
    ''' </summary>
    Private Sub configureAdvancedTab()
        adaptiveEnable = New CheckBox
        adaptiveTab.Controls.Add(adaptiveEnable)
        With adaptiveEnable
            .Location = New Point(10, 20)
            .Text = "Enable (Adaptive)"
            AddHandler .CheckedChanged, AddressOf adaptiveEnableCheckedChanged
        End With
        adaptiveLockout = New CheckBox
        adaptiveTab.Controls.Add(adaptiveLockout)
        With adaptiveLockout
            .Location = New Point(120, 20)
            .Text = "Lock Adaptive "
            AddHandler .CheckedChanged, AddressOf adaptiveLockoutCheckedChanged
        End With
        For i As Integer = 0 To adaptiveLabel.GetUpperBound(0)
            adaptiveLabel(i) = New Label
            adaptiveTab.Controls.Add(adaptiveLabel(i))
            With adaptiveLabel(i)
                .AutoSize = True
            End With
        Next
        adaptiveLabel(0).Text = "Set Point"
        ' Temperature captions take their unit from systemTempType when the tab is built; 0 means
        ' Fahrenheit and any other value means Celsius.
        If engineData.systemTempType = 0 Then
            adaptiveLabel(1).Text = "Min Temperature (" & myDegChar & "F) "
            adaptiveLabel(2).Text = "Max Temperature (" & myDegChar & "F) "
        Else
            adaptiveLabel(1).Text = "Min Temperature (" & myDegChar & "C) "
            adaptiveLabel(2).Text = "Max Temperature (" & myDegChar & "C) "
        End If

        adaptiveLabel(3).Text = "Time In Range Before Adjust (sec)"
        adaptiveLabel(4).Text = "Max Time To Adjust (From First Adjust) (sec)"
        adaptiveLabel(0).Location = New Point(10, adaptiveEnable.Bottom + 20)
        adaptiveLabel(1).Location = New Point(10, adaptiveLabel(0).Bottom + 20)
        adaptiveLabel(2).Location = New Point(10, adaptiveLabel(1).Bottom + 20)
        adaptiveLabel(3).Location = New Point(10, adaptiveLabel(2).Bottom + 20)
        adaptiveLabel(4).Location = New Point(10, adaptiveLabel(3).Bottom + 20)

        For i As Integer = 0 To adaptiveTextBox.GetUpperBound(0)
            adaptiveTextBox(i) = New MyTextBox
            adaptiveTab.Controls.Add(adaptiveTextBox(i))
            With adaptiveTextBox(i)
                .Width = 50
                ' Text box i is placed beside label i at x = 240, so there can be no more text
                ' boxes than labels.
                .Location = New Point(240, adaptiveLabel(i).Top - LabelToTextBoxOffset)
                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                AddHandler .LostFocus, AddressOf adaptiveTextBoxLostFocus
            End With
        Next
        adaptiveReset = New Button
        adaptiveTab.Controls.Add(adaptiveReset)
        With adaptiveReset
            .Width = 50
            ' The reset button goes 20 pixels below the last label, whatever the label count.
            .Location = New Point(10, adaptiveLabel(adaptiveLabel.GetUpperBound(0)).Bottom + 20)
            .Text = "Reset"
            AddHandler .Click, AddressOf adaptiveResetClick
        End With
    End Sub
    ''' <summary>
    ''' The Tag of the box that lost focus picks which adaptive field is converted and stored. Each
    ''' accepted change is written and then shown again through loadData.
    ''' </summary>
    Private Sub adaptiveTextBoxLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = True Then
            Exit Sub
        End If
        Dim j As Integer = CInt(DirectCast(sender, MyTextBox).Tag)
        Dim k As Single
        k = CSng(adaptiveTextBox(j).SingleValue)
        ' Index 0 is a valve position, indexes 1 and 2 are temperatures, and indexes 3 and 4 are
        ' times held as unsigned 16-bit ECU units.
        Select Case j
            Case 0
                Dim value As Short = IacPositionToEcuUnits(k)
                If value <> engineData.iacAdaptivePosition Then
                    engineData.iacAdaptivePosition = value
                    frmEthernet.WriteIdle(False)
                    loadData()
                End If
            Case 1
                Dim value As Short = TemperatureToEcuUnits(k)
                If value <> engineData.iacAdaptiveMinTemp Then
                    engineData.iacAdaptiveMinTemp = value
                    frmEthernet.WriteIdle(False)
                    loadData()
                End If
            Case 2
                Dim value As Short = TemperatureToEcuUnits(k)
                If value <> engineData.iacAdaptiveMaxTemp Then
                    engineData.iacAdaptiveMaxTemp = value
                    frmEthernet.WriteIdle(False)
                    loadData()
                End If
            Case 3
                Dim value As UInt16 = TimeToEcuUnits(k)
                If value <> engineData.iacAdaptiveTime Then
                    engineData.iacAdaptiveTime = value
                    frmEthernet.WriteIdle(False)
                    loadData()
                End If
            Case 4
                Dim value As UInt16 = TimeToEcuUnits(k)
                If value <> engineData.iacAdaptiveMaxTime Then
                    engineData.iacAdaptiveMaxTime = value
                    frmEthernet.WriteIdle(False)
                    loadData()
                End If
            Case Else
                MsgBox("Not defined")
        End Select
    End Sub
    ''' <summary>
    ''' Unlike the compare-first handlers, this one writes on every toggle outside setup.
    ''' </summary>
    Private Sub adaptiveEnableCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = False Then
            If adaptiveEnable.Checked = True Then
                engineData.iacAdaptiveEnable = 1
            Else
                engineData.iacAdaptiveEnable = 0
            End If
            frmEthernet.WriteIdle(False)
        End If
        ' updateLables runs even during setup, so the labels follow the checkbox state while the
        ' form is being filled.
        updateLables()
    End Sub
    Private Sub adaptiveLockoutCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' As with the enable box, the flag is written on every toggle outside setup without
        ' comparing it with the stored value.
        If setupFlag = False Then
            If adaptiveLockout.Checked = True Then
                engineData.iacAdaptiveLockout = 1
            Else
                engineData.iacAdaptiveLockout = 0
            End If
            frmEthernet.WriteIdle(False)
        End If
        ' An open frmTelnovo is reloaded after every lockout change, including changes made during
        ' setup.
        If frmTelnovo.Visible = True Then
            frmTelnovo.loadData()
        End If
    End Sub
End Class
