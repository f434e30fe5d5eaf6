' Builds and services the idle-control form's controls: the ignition tab with its checkbox and two
' one-row, eight-column grids, frame captions that follow the engine data's load type and unit
' settings, and handlers for the manual track bar, text boxes, combo boxes and grid edits. The
' value handlers return at once while setupFlag is set, store a new value into engineData only
' when it differs from the current one, and then call frmEthernet.WriteIdle(False). Every grid
' shares gridCellBeginEdit, which uses the grid's Tag to pick the grid, whitens the edited cell
' and records the bounds of the selected block in selectedRowMin/Max and selectedColMin/Max.
Option Explicit On


Partial Public Class frmIac
    Inherits System.Windows.Forms.Form




    'used for block data entry

    ' Ignition Tab Controls

    Private Sub configureIgnitionTab()
        ' i and j drive the cell-formatting loops; width and height are reused for both grids and
        ' then for the frame sizes.
        Dim i, j, width, height As Integer

        ' ignFrame must already be sized; each slot gets a fresh frame placed on the ignition tab.
        For i = 0 To UBound(ignFrame)
            ignFrame(i) = New MyFrameBox
            ignitionTab.Controls.Add(ignFrame(i))
        Next i

        ignFrame(0).Text = "Idle Target Error (delta RPM)"
        ignFrame(1).Text = "Ignition Compensation (" & myDegChar & ")"

        'Target Idle Error Grid
        ignTargetGrid = New simpleGrid
        ignFrame(0).Controls.Add(ignTargetGrid)
        With ignTargetGrid
            ' These handlers are shared with the other grids on the form, and the Tag set below is
            ' how they tell this grid apart.
            AddHandler .GotFocus, AddressOf gridGotFocus
            AddHandler .CellBeginEdit, AddressOf gridCellBeginEdit
            AddHandler .CellEndEdit, AddressOf gridCellEndEdit

            .RowCount = 1
            .ColumnCount = 8

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False

            .Visible = True
            .ScrollBars = ScrollBars.None
            .Rows(0).Height = 18

            height = .Rows(0).Height                           'calculate grid height based on number of rows
            width = 50
            ' With 50-pixel columns the grid is 8*50+8 = 408 wide and 18+2 = 20 high, so all eight
            ' cells show with scroll bars turned off.
            .Size = New Point((width * 8) + 8, height + 2)
            ' Tag 6 selects this grid in gridCellBeginEdit.
            .Tag = 6


            ' format the grid 
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = width
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' Target error cells show whole numbers on the axis color.
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.BackColor = axisColor
                    .Item(i, j).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)

                Next j
            Next i

        End With

        ' create checkbox to enable ignition compensation
        ignCompEnable = New CheckBox
        ignitionTab.Controls.Add(ignCompEnable)
        With ignCompEnable
            .Text = "Enable (Ignition)"
            .Location = New Point(10, 20)
            ' The checkbox sits at the top of the tab, and the frames below are placed from its
            ' Bottom.
            AddHandler ignCompEnable.CheckedChanged, AddressOf ignCompEnableCheckChanged
        End With

        'Ignition Compensation Grid (degrees)
        ignCompGrid = New simpleGrid
        ignFrame(1).Controls.Add(ignCompGrid)
        With ignCompGrid
            AddHandler .GotFocus, AddressOf gridGotFocus
            AddHandler .CellBeginEdit, AddressOf gridCellBeginEdit
            AddHandler .CellEndEdit, AddressOf gridCellEndEdit

            ' Only the compensation grid gets the custom Paint handler.
            AddHandler .Paint, AddressOf GridPaint

            .RowCount = 1
            .ColumnCount = 8

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False

            .Visible = True
            .ScrollBars = ScrollBars.None
            .Rows(0).Height = 18

            height = .Rows(0).Height                           'calculate grid height based on number of rows
            width = 50
            .Size = New Point((width * 8) + 8, height + 2)
            ' Tag 7 selects this grid in gridCellBeginEdit.
            .Tag = 7


            ' format the grid 
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = width
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' Compensation degrees show one decimal on the normal grid color, unlike the
                    ' target grid.
                    .Item(i, j).Style.Format = "F1"
                    .Item(i, j).Style.BackColor = gridColor
                    .Item(i, j).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)

                Next j
            Next i

        End With
        ' adjust frames
        With afFrame(1)
            ' afFrame(1) and afText(2) must already exist when this runs; the frame goes under the
            ' checkbox and its width follows the text box's right edge.
            .Location = New Point(10, ignCompEnable.Bottom + 10)
            .Size = New Point(afText(2).Right + 10, 100)
        End With

        ' Both frames are 408+25 = 433 wide, each sized from the target grid because the two grids
        ' are the same size.
        ignFrame(0).Width = ignTargetGrid.Width + 25
        ignFrame(1).Width = ignTargetGrid.Width + 25

        ' 18-pixel row plus 40 gives 58, leaving room for the caption above the grid placed at y =
        ' 20.
        height = ignTargetGrid.Rows(0).Height + 40

        ignFrame(0).Size = New Point(ignFrame(0).Width, height)
        ignFrame(1).Size = New Point(ignFrame(0).Width, height)

        ' The compensation frame is placed first so the target frame can sit 10 pixels below its
        ' Bottom; both sit to the right of afFrame(1).
        ignFrame(1).Location = New Point(afFrame(1).Right + 10, ignCompEnable.Bottom + 10)
        ignFrame(0).Location = New Point(afFrame(1).Right + 10, ignFrame(1).Bottom + 10)

        'adjust grids
        ignTargetGrid.Location = New Point(10, 20)
        ignCompGrid.Location = New Point(10, 20)

    End Sub

    ''' <summary>
    ''' Sets the frame captions; only the load and temperature captions depend on engineData, so
    ''' this is called again when the load type changes.
    ''' </summary>
    Public Sub updateFrame()
        ' adjust frame labels to match engine data

        frame(0).Text = "Park Position  "

        Select Case engineData.iacLoadType
            Case IAC_LOAD_TYPE_TPS
                frame(1).Text = "Load - TPS (%) "
            Case IAC_LOAD_TYPE_MAP
                ' systemPressureType 0 means psi; any other value shows kPa.
                If engineData.systemPressureType = 0 Then
                    frame(1).Text = "Load - MAP (psi) "
                Else
                    frame(1).Text = "Load - MAP (kPa) "
                End If
            Case IAC_LOAD_TYPE_MAF
                frame(1).Text = "Load - MAF Load (g/rev) "
            ' A load type that matches none of the three constants shows Unknown instead of
            ' leaving the old caption.
            Case Else
                frame(1).Text = "Unknown"
        End Select

        ' systemTempType 0 means Fahrenheit; any other value means Celsius.
        If engineData.systemTempType = 0 Then
            frame(2).Text = "Temperature (" & myDegChar & "F) "
        Else : frame(2).Text = "Temperature (" & myDegChar & "C) "
        End If

        frame(3).Text = "Target Idle RPM"
        frame(4).Text = "Start Position"
        frame(5).Text = "Min Position"
        frame(6).Text = "Max Position"
    End Sub


    ''' <summary>
    ''' Turns the track bar value into the manual IAC position, sends it only when it changed, and
    ''' relabels using the same unit rule as myTextLostFocus.
    ''' </summary>
    Private Sub manualTrackBarValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim tempValue As Short
        ' Programmatic changes while the form is being filled must not be written back.
        If setupFlag <> False Then Return
        ' Without step units the position is held in half units, so 0..200 covers a shown range of
        ' 0.0 to 100.0; in step units the range is 0..255.
        If iacPositonIsStepsFlag = False Then
            tempValue = CShort(manualTrackBar.Value)
            If tempValue > 200 Then tempValue = 200
            If tempValue < 0 Then tempValue = 0
        Else
            tempValue = CShort(manualTrackBar.Value)
            If tempValue < 0 Then tempValue = 0
            If tempValue > 255 Then tempValue = 255
        End If

        ' only update on change
        If tempValue <> engineData.iacDesiredPositionManual Then
            engineData.iacDesiredPositionManual = tempValue
            ' update ECU
            frmEthernet.WriteIdle(False)
        End If

    
        If iacPositonIsStepsFlag = True Then
            manualLabel.Text = "Manual Position " & engineData.iacDesiredPositionManual.ToString("F0")
        Else
            ' Half units are shown halved, e.g. a stored 75 reads Manual Position 37.5.
            manualLabel.Text = "Manual Position " & (engineData.iacDesiredPositionManual / 2).ToString("F1")
        End If

    End Sub

    ''' <summary>
    ''' Commits a parameter text box when it loses focus; the box's Tag is both its index into
    ''' myText and the Select Case selector below.
    ''' </summary>
    Private Sub myTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim changeFlag As Boolean = False
        Dim data As Short
        Dim index As Integer
        Dim myValue As Single
        Dim objectBox As MyTextBox
        Dim errorCheck As Integer


        ' Ignored while setupFlag is set, so focus changes during loading do not send writes.
        If setupFlag <> False Then Return

        objectBox = DirectCast(sender, MyTextBox)
        index = CInt(objectBox.Tag)

        ' pick up data
        myValue = CType(myText(index).SingleValue, Single)
        ' The Single is rounded to a Short here for the plain integer fields; a value outside the
        ' Short range makes the conversion throw.
        data = CType(myValue, Short)

        Select Case index
            Case 0 ' iacGainP 
                If data <> engineData.iacGainP Then
                    engineData.iacGainP = data
                    changeFlag = True
                End If
            Case 1 ' iacGainI 
                If data <> engineData.iacGainI Then
                    engineData.iacGainI = data
                    changeFlag = True
                End If
            Case 2 ' iacGainD 
                If data <> engineData.iacGainD Then
                    engineData.iacGainD = data
                    changeFlag = True
                End If
            Case 3 ' iacRpmDeadBand 
                If data <> engineData.iacRpmDeadBand Then
                    engineData.iacRpmDeadBand = data
                    changeFlag = True
                End If
            Case 4 ' iacMaxLoad 

                ' Max load is converted from display units according to the current load type, so
                ' the same typed number means different ECU values for TPS, MAP and MAF.
                Select Case engineData.iacLoadType
                    Case IAC_LOAD_TYPE_TPS
                        data = PercentToEcuUnits(myValue)

                    Case IAC_LOAD_TYPE_MAP
                        data = PressureToEcuUnits(myValue)

                    Case IAC_LOAD_TYPE_MAF
                        data = GramsPerRevToEcuUnits(myValue)

                    Case Else
                        ' shouldn't get here, value will not change
                        data = 0
                End Select

                If data <> engineData.iacMaxLoad Then
                    engineData.iacMaxLoad = data
                    changeFlag = True
                End If
            Case 5 ' iacMaxRpm 
                If data <> engineData.iacMaxRpm Then
                    engineData.iacMaxRpm = data
                    changeFlag = True
                End If
            Case 6 ' iacRpmStart 
                If data <> engineData.iacRpmStart Then
                    engineData.iacRpmStart = data
                    changeFlag = True
                End If
            Case 7 ' iacMinPosition 
                ' Without step units the typed value is in half steps, e.g. 37.5 becomes 75 and
                ' anything above 100 clamps to 200; in step units the rounded value is used as is.
                If iacPositonIsStepsFlag = False Then ' convert to steps
                    data = CShort(myValue * 2)
                    If data > 200 Then data = 200
                    If data < 0 Then data = 0
                End If
                If data <> engineData.iacMinPosition Then
                    engineData.iacMinPosition = data
                    changeFlag = True
                End If
            Case 8 ' iacMaxPosition 

                If iacPositonIsStepsFlag = False Then ' convert to steps
                    data = CShort(myValue * 2)
                    If data > 200 Then data = 200
                    If data < 0 Then data = 0
                End If
                If data <> engineData.iacMaxPosition Then
                    engineData.iacMaxPosition = data
                    changeFlag = True
                End If
            Case 9 ' iacStartTime 
                ' Time fields go through TimeToEcuUnits before comparing, and the result is stored
                ' as an unsigned field.
                data = CShort(TimeToEcuUnits(myValue))
                If data <> engineData.iacStartTime Then
                    engineData.iacStartTime = CUShort(data)
                    changeFlag = True
                End If
            Case 10 ' iacControlTime 
                data = CShort(TimeToEcuUnits(myValue))
                If data <> engineData.iacControlTime Then
                    ' iacControlTime is a byte, so CByte throws if the converted time falls
                    ' outside 0..255.
                    engineData.iacControlTime = CByte(data)
                    changeFlag = True
                End If
            Case 11 ' iacUpdateRateStart 

                data = CShort(TimeToEcuUnits(myValue))
                If data <> engineData.iacUpdateRateStart Then
                    engineData.iacUpdateRateStart = CUShort(data)
                    changeFlag = True
                End If
            Case 12 ' iacUpdateRatePark 
                data = CShort(TimeToEcuUnits(myValue))
                If data <> engineData.iacUpdateRatePark Then
                    engineData.iacUpdateRatePark = CUShort(data)
                    changeFlag = True
                End If
            Case 13 ' iacUpdateRateIncrease 
                data = CShort(TimeToEcuUnits(myValue))
                If data <> engineData.iacUpdateRateIncrease Then
                    engineData.iacUpdateRateIncrease = CUShort(data)
                    changeFlag = True
                End If
            Case 14 ' iacUpdateRateDecrease 
                data = CShort(TimeToEcuUnits(myValue))
                If data <> engineData.iacUpdateRateDecrease Then
                    engineData.iacUpdateRateDecrease = CUShort(data)
                    changeFlag = True
                End If

            Case Else
                ' Tags outside 0..14 only show a message and change nothing.
                MsgBox("Error")
        End Select

        ' After a write, loadData refreshes the controls so they show the value as stored, e.g.
        ' after clamping or unit conversion.
        If changeFlag = True Then
            frmEthernet.WriteIdle(False)
            loadData()
        End If

    End Sub

    ''' <summary>
    ''' Stores a combo box choice as a byte setting; the box's Tag picks the engineData field and
    ''' SelectedIndex is the stored value.
    ''' </summary>
    Private Sub sensorComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim data As Integer
        Dim index As Integer
        Dim changeFlag As Boolean = False
        Dim errorCheck As Integer

        If setupFlag = True Then
            Return
        End If

        index = CInt(DirectCast(sender, MyComboBox).Tag)

        data = sensorCombo(index).SelectedIndex
        Select Case index
            Case 0 ' rpm filter 
                If engineData.iacRpmFilterType <> data Then
                    engineData.iacRpmFilterType = CByte(data)
                    changeFlag = True
                End If
            Case 1 ' Load input 
                If engineData.iacLoadType <> data Then
                    engineData.iacLoadType = CByte(data)
                    changeFlag = True
                    ' Changing the load type changes the max-load units and frame captions, so
                    ' captions and data are refreshed before the write.
                    updateFrame()
                    loadData()
                End If
            Case 2 ' Temp input 
                If engineData.iacTempType <> data Then
                    engineData.iacTempType = CByte(data)
                    changeFlag = True
                End If

            Case 3 ' battery 
                If engineData.iacPowerLevelType <> data Then
                    engineData.iacPowerLevelType = CByte(data)
                    changeFlag = True
                End If
            Case 4 ' step rate 
                If engineData.iacStepRateType <> data Then
                    engineData.iacStepRateType = CByte(data)
                    changeFlag = True
                End If
            Case 5  ' Range Extender
                If engineData.iacRangeExtender <> data Then
                    engineData.iacRangeExtender = CByte(data)
                    changeFlag = True
                End If

            Case Else
                ' Tags outside 0..5 only show a message; changeFlag stays False, so nothing is
                ' written.
                MsgBox("Unknown Type")
        End Select

        If changeFlag = True Then
            frmEthernet.WriteIdle(False)
        End If

    End Sub

    ''' <summary>
    ''' Checks the grid Tag against the same values as gridCellBeginEdit, but each listed case is
    ''' empty; only tags other than 1..5 show a message.
    ''' </summary>
    Private Sub keep(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim index As Object

        index = (DirectCast(sender, simpleGrid)).Tag

        Select Case index
            Case 2

            Case 3

            Case 1

            Case 4

            Case 5

            Case Else
                MsgBox("unKnown Grid")
        End Select

    End Sub

    ''' <summary>
    ''' Tag values 1 to 11 each name one grid; the edited cell turns white while editing, and the
    ''' block bounds are recomputed before the edit.
    ''' </summary>
    Private Sub gridCellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim index As Object

        ' Tag is held as Object, and Select Case compares it with the integer case values.
        index = (DirectCast(sender, simpleGrid)).Tag

        Select Case index
            Case 2
                loadGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                FindMaxMinSelectedRegion(loadGrid)
            Case 3
                tempGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                FindMaxMinSelectedRegion(tempGrid)
            Case 1
                parkGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                FindMaxMinSelectedRegion(parkGrid)

            Case 4
                targetRpmgrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                FindMaxMinSelectedRegion(targetRpmgrid)

            Case 5
                startPositionGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                FindMaxMinSelectedRegion(startPositionGrid)

            Case 7
                ignCompGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                FindMaxMinSelectedRegion(ignCompGrid)

            Case 6
                ignTargetGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                FindMaxMinSelectedRegion(ignTargetGrid)

            Case 8
                fuelPositionGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                FindMaxMinSelectedRegion(fuelPositionGrid)

            Case 9
                fuelCompGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                FindMaxMinSelectedRegion(fuelCompGrid)

            Case 10
                minPositionGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                FindMaxMinSelectedRegion(minPositionGrid)

            Case 11
                maxPositionGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
                FindMaxMinSelectedRegion(maxPositionGrid)


            Case Else
                MsgBox("unKnown gridBeginEdit")
        End Select
    End Sub

    ''' <summary>
    ''' Scans the selected cells once, keeping the lowest and highest row and column indexes seen;
    ''' e.g. cells at columns 2, 5 and 3 of row 0 give rows 0..0 and columns 2..5.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal myGrid As simpleGrid)
        '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
        'This sub calculates the max and min rows and columns for the total 
        'selected cells. This way we can save processing time by only looking
        'at the data that is required for block processing.
        '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@


        Dim targetVectorCount As Integer
        Dim i As Integer
        Dim rowIdx, colIdx As Integer

        'Check if we have anything selected
        targetVectorCount = myGrid.GetCellCount(DataGridViewElementStates.Selected)
        ' With no selection the four bound fields keep whatever values they held before.
        If targetVectorCount <> 0 Then
            selectedRowMax = myGrid.SelectedCells(0).RowIndex
            selectedRowMin = myGrid.SelectedCells(0).RowIndex
            selectedColMax = myGrid.SelectedCells(0).ColumnIndex
            selectedColMin = myGrid.SelectedCells(0).ColumnIndex
            ' The first cell seeds all four bounds, so the loop starts at index 1 and is skipped
            ' for a single cell.
            If targetVectorCount >= 2 Then
                For i = 1 To targetVectorCount - 1
                    rowIdx = myGrid.SelectedCells(i).RowIndex
                    colIdx = myGrid.SelectedCells(i).ColumnIndex
                    If selectedRowMax < rowIdx Then
                        selectedRowMax = rowIdx
                    End If
                    If selectedRowMin > rowIdx Then
                        selectedRowMin = rowIdx
                    End If

                    If selectedColMax < colIdx Then
                        selectedColMax = colIdx
                    End If
                    If selectedColMin > colIdx Then
                        selectedColMin = colIdx
                    End If
                Next
            End If
        End If
    End Sub

End Class
