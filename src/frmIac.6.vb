' Builds the fuel-compensation tab of the idle air control form, saves edits to its checkboxes,
' text boxes and combos, and draws live cursors on the idle lookup grids. Each edit handler
' compares the control value with engineData and only on a change updates it, calls writeIdle and
' then reloads or re-enables the form. updateCursors finds the bracketing breakpoint pairs from
' realTimeData, HighlightGrid recolors those cells and calls updateCursorDot, and GridPaint later
' draws a cross at the pixel positions left in cursorDotX and cursorDotY. Handlers return early
' while setupFlag is set, so values loaded into controls are not written back. The bump output
' channel is kept in step with engineData.digitalOutputType through fixOutputChannel and
' writeDigitalArrays.
Imports System.Drawing.Drawing2D

Partial Public Class frmIac
    Inherits Form







    ''' <summary>
    ''' Passes True to writeIdle where every other handler here passes False, and does nothing while
    ''' setupFlag is set.
    ''' </summary>
    Private Sub adaptiveResetClick(ByVal sender As Object, ByVal e As EventArgs)
        If (Not setupFlag) Then
            writeIdle(True)
        End If
    End Sub

    Private Sub configureFuelTab()
        Dim i As Integer


        ' UBound is the last index, so every slot of fuelFrame gets a new frame on fuelTab; the
        ' code below needs at least two slots.
        For i = 0 To UBound(fuelFrame)
            fuelFrame(i) = New MyFrameBox
            fuelTab.Controls.Add(fuelFrame(i))
        Next

        fuelFrame(0).Text = "Position "
        fuelFrame(1).Text = "Fuel Compensation (%)"

        '////////////////////////////////////////

        fuelPositionGrid = New simpleGrid()
        fuelFrame(0).Controls.Add(fuelPositionGrid)

        With fuelPositionGrid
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

            Dim myHeight As Integer = .Rows(0).Height
            Dim myWidth As Integer = 50

            ' One row of eight 50-pixel columns gives 8*50+8 = 408 by 18+2 = 20 pixels, a few
            ' pixels beyond the cells, which suits the hidden scrollbars.
            .Size = New Point(myWidth * 8 + 8, myHeight + 2)

            ' Tag holds the plain number 8 rather than a GridTagEnum value; no Paint handler is
            ' attached to this grid, so GridPaint never reads it.
            .Tag = 8

            ' set the column and row widths, the background colors, the text alignment  and the font size
            Dim ix As Integer
            Dim iy As Integer
            For ix = 0 To .ColumnCount - 1
                .Columns(ix).Width = myWidth
                For iy = 0 To .RowCount - 1
                    .Item(ix, iy).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' Axis-colored whole numbers, unlike the compensation grid below, which shows
                    ' one decimal on gridColor.
                    .Item(ix, iy).Style.Format = "F0"
                    .Item(ix, iy).Style.BackColor = axisColor
                    .Item(ix, iy).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
                Next
            Next

        End With

        '////////////////////////////////////////
        ' enable
        '///////////////////////////////////////

        fuelCompEnable = New CheckBox()
        fuelTab.Controls.Add(fuelCompEnable)

        With fuelCompEnable
            .AutoSize = True
            .Text = "Enable (Fuel)"
            .Location = New Point(10, 20)
            AddHandler .CheckedChanged, AddressOf fuelCompEnableCheckChanged
        End With

        fuelCompRangeEnable = New CheckBox()
        fuelTab.Controls.Add(fuelCompRangeEnable)

        With fuelCompRangeEnable
            .AutoSize = True
            .Text = "Only use fuel comp below max rpm and max load"
            ' Placed from fuelCompEnable.Right, so the first checkbox must already be created,
            ' auto-sized and positioned.
            .Location = New Point(fuelCompEnable.Right + 20, 20)
            AddHandler .CheckedChanged, AddressOf fuelCompRangeEnableCheckChanged
        End With


        '////////////////////////////////////////

        fuelCompGrid = New simpleGrid()
        fuelFrame(1).Controls.Add(fuelCompGrid)

        With fuelCompGrid
            AddHandler .GotFocus, AddressOf gridGotFocus
            AddHandler .CellBeginEdit, AddressOf gridCellBeginEdit
            AddHandler .CellEndEdit, AddressOf gridCellEndEdit
            ' Of the two grids only this one gets GridPaint, so only it shows the live cursor
            ' cross.
            AddHandler .Paint, AddressOf GridPaint

            .RowCount = 1
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Rows(0).Height = 18

            Dim myHeight As Integer = .Rows(0).Height
            Dim myWidth As Integer = 50

            .Size = New Point(myWidth * 8 + 8, myHeight + 2)

            ' GridPaint uses this Tag both to choose the enable flag and as the index into
            ' cursorDotX and cursorDotY, which updateCursorDot fills for the same index from
            ' lookupPos1 and lookupPos2.
            .Tag = GridTagEnum.Iac_FuelPosition

            ' set the column and row widths, the background colors, the text alignment  and the font size
            Dim ix As Integer
            Dim iy As Integer
            For ix = 0 To .ColumnCount - 1
                .Columns(ix).Width = myWidth
                For iy = 0 To .RowCount - 1
                    .Item(ix, iy).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(ix, iy).Style.Format = "F1"
                    .Item(ix, iy).Style.BackColor = gridColor
                    .Item(ix, iy).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
                Next
            Next

        End With


        ' afFrame(2) and afText(4) must already exist; their size and position here set where both
        ' fuel frames go.
        afFrame(2).Location = New Point(10, fuelCompEnable.Bottom + 10)
        afFrame(2).Size = New Point(afText(4).Right + 10, 100)


        fuelFrame(0).Width = fuelPositionGrid.Width + 25
        fuelFrame(1).Width = fuelPositionGrid.Width + 25

        ' 18 + 40 = 58 pixels, leaving room for the frame caption above the grid placed at y = 20.
        Dim tempHeight = fuelPositionGrid.Rows(0).Height + 40


        fuelFrame(0).Size = New Point(fuelFrame(0).Width, tempHeight)

        fuelFrame(1).Size = New Point(fuelFrame(0).Width, tempHeight)


        ' fuelFrame(1) must be placed first because fuelFrame(0) is stacked below it using its
        ' Bottom.
        fuelFrame(1).Location = New Point(afFrame(2).Right + 10, fuelCompEnable.Bottom + 10)

        fuelFrame(0).Location = New Point(afFrame(2).Right + 10, fuelFrame(1).Bottom + 10)

        fuelPositionGrid.Location = New Point(10, 20)

        fuelCompGrid.Location = New Point(10, 20)

    End Sub


    ''' <summary>
    ''' Maps Checked to 1 or 0, and only when that differs from engineData saves the new value,
    ''' calls writeIdle(False) and then updateEnable.
    ''' </summary>
    Private Sub fuelCompEnableCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        If (setupFlag) Then
            Return
        End If
        Dim x As Byte
        If (fuelCompEnable.Checked) Then
            x = 1
        Else
            x = 0
        End If
        If (x <> engineData.iacFuelCompEnable) Then
            engineData.iacFuelCompEnable = x
            writeIdle(False)
            updateEnable()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as fuelCompEnableCheckChanged, for the flag that limits fuel compensation to
    ''' below max rpm and max load.
    ''' </summary>
    Private Sub fuelCompRangeEnableCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        If (setupFlag) Then
            Return
        End If
        Dim x As Byte
        If (fuelCompRangeEnable.Checked) Then
            x = 1
        Else
            x = 0
        End If
        If (x <> engineData.iacFuelCompRangeEnable) Then
            engineData.iacFuelCompRangeEnable = x
            writeIdle(False)
            updateEnable()
        End If
    End Sub

    Private Sub updateCursors()

        ' Repaints the cells at the old lookup indices in the background color, so it has to run
        ' before those indices are reset below.
        HighlightGrid(True)

        Dim i As Integer
        Dim j As Integer

        Const maxIndexY As Byte = 3 ' 0..3
        Const maxIndexX As Byte = 7 ' 0..7

        lookupX1 = 0
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0


        tempValue = realTimeData.iacTemp


        ' The load is scaled per load type (MAP as-is, MAF times 100, TPS times 10) before
        ' comparing with iacLoadArray; any other load type leaves loadValue as it was on the
        ' previous call.
        Select Case engineData.iacLoadType
            Case IAC_LOAD_TYPE_MAP

                loadValue = realTimeData.map.cal

            Case IAC_LOAD_TYPE_MAF

                loadValue = realTimeData.mafLoad.cal * 100

            Case IAC_LOAD_TYPE_TPS

                loadValue = realTimeData.tps.cal * 10

        End Select

        ' Keeps the last row whose breakpoint is above the load, so the load axis is read as
        ' descending: with {100, 80, 60, 40} and load 70, rows 0 and 1 match, giving lookupY1 = 1
        ' and lookupY2 = 2. A load below every breakpoint gives 3 and 4, clamped to 3; a load at
        ' or above row 0 leaves both at 0.
        For i = 0 To maxIndexY

            If (loadValue < engineData.iacLoadArray(i)) Then
                lookupY1 = i
                lookupY2 = i + 1
            End If

        Next

        If (lookupY2 > maxIndexY) Then

            lookupY2 = maxIndexY

        End If

        ' Keeps the last column whose breakpoint is below the temperature, so this axis is read as
        ' ascending: with breakpoints 40 and 60 at columns 3 and 4, a temperature of 50 gives
        ' lookupX1 = 3 and lookupX2 = 4. Above the last breakpoint, 7 and 8 are clamped to 7.
        For j = 0 To maxIndexX

            If (tempValue > engineData.iacTempArray(j)) Then

                lookupX1 = j
                lookupX2 = j + 1

            End If

        Next

        If (lookupX2 > maxIndexX) Then

            lookupX2 = maxIndexX

        End If

        '/////////////////////////////////////////////////////////////////////////////////

        tempValue = realTimeData.iacPosition - realTimeData.iacAdaptiveOffset

        lookupPos1 = 0
        lookupPos2 = 0

        For j = 0 To maxIndexX

            If (tempValue > engineData.iacFuelPositionArray(j)) Then
                lookupPos1 = j
                lookupPos2 = j + 1
            End If
        Next

        If (lookupPos2 > maxIndexX) Then

            lookupPos2 = maxIndexX

        End If


        ' Rpm error is actual minus target, so idling below target gives a negative value to look
        ' up in iacIgnTargetErrorArray.
        tempValue = realTimeData.iacRpm - realTimeData.iacTargetRpm

        lookupRpm1 = 0
        lookupRpm2 = 0

        For j = 0 To maxIndexX

            If (tempValue > engineData.iacIgnTargetErrorArray(j)) Then
                lookupRpm1 = j
                lookupRpm2 = j + 1
            End If
        Next

        If (lookupRpm2 > maxIndexX) Then

            lookupRpm2 = maxIndexX

        End If

        ' Paints the new cells in the active color and, through HighlightGrid, recomputes the
        ' cursor dot positions.
        HighlightGrid(False)


    End Sub

    ''' <summary>
    ''' With backGroundFlag True the cells at the current indices go back to gridColor; otherwise
    ''' they turn red when idle control is enabled, or DISABLE_COLOR when it is not. Nothing happens
    ''' while the ECU is offline, and that includes the cursor dots.
    ''' </summary>
    Private Sub HighlightGrid(ByVal backGroundFlag As Boolean)

        If (Not ecuOnline) Then
            Return
        End If

        Dim c As Color

        Me.SuspendLayout()
        '//////////////////////////////////////////////////
        If (backGroundFlag) Then
            c = gridColor
        ElseIf (engineData.iacEnable > 0) Then
            c = Color.Red
        Else
            c = DISABLE_COLOR
        End If

        '//////////////////////////////////////////////////////////////
        parkGrid(lookupX1, lookupY1).Style.BackColor = c
        parkGrid(lookupX1, lookupY2).Style.BackColor = c
        parkGrid(lookupX2, lookupY1).Style.BackColor = c
        parkGrid(lookupX2, lookupY2).Style.BackColor = c

        targetRpmgrid(lookupX1, 0).Style.BackColor = c
        targetRpmgrid(lookupX2, 0).Style.BackColor = c

        startPositionGrid(lookupX1, 0).Style.BackColor = c
        startPositionGrid(lookupX2, 0).Style.BackColor = c

        minPositionGrid(lookupX1, 0).Style.BackColor = c
        minPositionGrid(lookupX2, 0).Style.BackColor = c

        maxPositionGrid(lookupX1, 0).Style.BackColor = c
        maxPositionGrid(lookupX2, 0).Style.BackColor = c

        ' The fuel and ignition grids show DISABLE_COLOR whenever their compensation or idle
        ' control is off, even on the background pass, so erasing a cursor there does not restore
        ' gridColor.
        If (engineData.iacEnable > 0 And engineData.iacFuelCompEnable > 0) Then
            fuelCompGrid(lookupPos1, 0).Style.BackColor = c
            fuelCompGrid(lookupPos2, 0).Style.BackColor = c
        Else
            fuelCompGrid(lookupPos1, 0).Style.BackColor = DISABLE_COLOR
            fuelCompGrid(lookupPos2, 0).Style.BackColor = DISABLE_COLOR
        End If


        If (engineData.iacEnable > 0 And engineData.iacIgnCompEnable > 0) Then
            ignCompGrid(lookupRpm1, 0).Style.BackColor = c
            ignCompGrid(lookupRpm2, 0).Style.BackColor = c
        Else
            ignCompGrid(lookupRpm1, 0).Style.BackColor = DISABLE_COLOR
            ignCompGrid(lookupRpm2, 0).Style.BackColor = DISABLE_COLOR
        End If


        updateCursorDot()

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Each index of cursorDotX is treated as a GridTagEnum value: the matching grid, the live
    ''' value and the bracketing breakpoints turn into a pixel position, which is left for
    ''' GridPaint. The grid field is reassigned on each matched index.
    ''' </summary>
    Private Sub updateCursorDot()

        Dim myHeight As Single
        Dim myWidth As Single

        Dim dy As Single
        Dim dx As Single

        Dim x As Single
        Dim y As Single

        Dim lp1 As Single
        Dim lp2 As Single

        Dim realValue As Single
        Dim realLoad As Single


        Dim mp As Byte
        Dim mpY As Byte
        Dim i As Integer

        For i = 0 To UBound(cursorDotX)

            ' Any index matching no case keeps noGridForIndex True and is skipped. grid then still holds the
            ' previous grid.
            Dim pointFlag As Boolean = False
            Dim noGridForIndex As Boolean = True

            Select Case i
                Case GridTagEnum.Iac_IacParkPosition
                    grid = parkGrid
                    realValue = realTimeData.iacTemp
                    realLoad = realTimeData.iacLoad
                    pointFlag = True
                    noGridForIndex = False
                Case GridTagEnum.Iac_TargetRpm
                    grid = targetRpmgrid
                    realValue = realTimeData.iacTemp
                    noGridForIndex = False
                Case GridTagEnum.Iac_PreCrankPosition
                    grid = startPositionGrid
                    realValue = realTimeData.iacTemp
                    noGridForIndex = False
                Case GridTagEnum.Iac_IgnCompensation
                    grid = ignCompGrid
                    realValue = realTimeData.iacRpm - realTimeData.iacTargetRpm
                    noGridForIndex = False

                Case GridTagEnum.Iac_FuelPosition
                    grid = fuelCompGrid
                    realValue = realTimeData.iacPosition - realTimeData.iacAdaptiveOffset
                    noGridForIndex = False

                Case GridTagEnum.Iac_MinPosition
                    grid = minPositionGrid
                    realValue = realTimeData.iacTemp
                    noGridForIndex = False

                Case GridTagEnum.Iac_MaxPosition
                    grid = maxPositionGrid
                    realValue = realTimeData.iacTemp
                    noGridForIndex = False
            End Select

            If Not noGridForIndex Then

                ' The offset from Iac_IgnCompensation picks the axis: 2 reads the fuel-position
                ' breakpoints, 0 the rpm-error breakpoints, and every other grid the temperature
                ' breakpoints with the load row as well. mp is the column just after the lower
                ' bracket.
                Select Case (i - GridTagEnum.Iac_IgnCompensation)

                    Case 2
                        lp1 = engineData.iacFuelPositionArray(lookupPos1)
                        lp2 = engineData.iacFuelPositionArray(lookupPos2)
                        mp = lookupPos1 + 1

                    Case 0
                        lp1 = engineData.iacIgnTargetErrorArray(lookupRpm1)
                        lp2 = engineData.iacIgnTargetErrorArray(lookupRpm2)
                        mp = lookupRpm1 + 1

                    Case Else

                        lp1 = engineData.iacTempArray(lookupX1)
                        lp2 = engineData.iacTempArray(lookupX2)
                        mp = lookupX1 + 1
                        mpY = lookupY1 + 1


                End Select


                myWidth = grid.Columns(0).Width
                myHeight = grid.Rows(0).Height


                x = grid.RowHeadersWidth + (myWidth * mp)
                y = grid.ColumnHeadersHeight + (myHeight * mpY)

                Dim myRect As Rectangle

                ' Each branch anchors x at the center of the lower bracket column lookupX1. Inside
                ' the grid, the right edge of column mp minus 1.5 widths is the center of column
                ' mp-1. When mp is past the last column, the right edge of the last column minus
                ' half a width gives that same center.
                If mp < grid.ColumnCount And mpY < grid.RowCount Then

                    myRect = grid.GetCellDisplayRectangle(mp, mpY, True)

                    x = myRect.Left + myRect.Width - ((3 * myWidth) / 2)
                    y = myRect.Top + myRect.Height - myHeight / 2

                ElseIf mp >= grid.ColumnCount And mpY < grid.RowCount Then
                    myRect = grid.GetCellDisplayRectangle(mp - 1, mpY, True)

                    x = myRect.Left + myRect.Width - ((1 * myWidth) / 2)
                    y = myRect.Top + myRect.Height - myHeight / 2

                ElseIf mp < grid.ColumnCount And mpY >= grid.RowCount Then

                    If pointFlag Then
                        myRect = grid.GetCellDisplayRectangle(mp, mpY - 1, True)
                    Else
                        myRect = grid.GetCellDisplayRectangle(mp, 0, True)
                    End If

                    x = myRect.Left + myRect.Width - ((3 * myWidth) / 2)
                    y = myRect.Top + myRect.Height + (myHeight / 2)

                Else

                    If pointFlag Then
                        myRect = grid.GetCellDisplayRectangle(mp - 1, mpY - 1, True)
                    Else
                        myRect = grid.GetCellDisplayRectangle(mp - 1, 0, True)
                    End If


                    x = myRect.Left + myRect.Width - ((1 * myWidth) / 2)
                    y = myRect.Top + myRect.Height + (myHeight / 2)
                End If



                ' Interpolates linearly between the two breakpoints: with 40 and 60 and a value of
                ' 50 on 50-pixel columns, dx = (10 / 20) * 50 = 25, halfway to the next column
                ' center. Equal breakpoints, as at a clamped edge, leave the dot on the lower
                ' column center.
                If lp1 = lp2 Then
                    dx = 0
                Else
                    dx = ((realValue - lp1) / (lp2 - lp1)) * myWidth

                    ' A rectangle at X = 0, as for a cell that is not displayed, pins the dot to x
                    ' = 5.
                    If myRect.X = 0 Then
                        dx = -x + 5
                    End If

                End If

                x += dx

                ' Anything not clearly inside the grid goes to -10, so the 5-pixel arms of the
                ' cross fall entirely off the left edge.
                If myRect.X >= 2 Then
                    cursorDotX(i) = x
                Else
                    cursorDotX(i) = -10
                End If

                ' Only the park grid moves vertically. The fraction runs from 0 at lookupY2's load
                ' up to 1 at lookupY1's load and moves the dot up by as much as one row. For
                ' example, with 80 on row 1, 60 on row 2 and a load of 70, dy = (10 / -20) * -h...
                If pointFlag Then


                    lp1 = engineData.iacLoadArray(lookupY1)
                    lp2 = engineData.iacLoadArray(lookupY2)

                    If lp2 = lp1 Then
                        dy = -(myHeight)
                    Else
                        ' With 80 on row 1, 60 on row 2 and a load of 70, the fraction is (70 -
                        ' 60) / (80 - 60) = 0.5 and dy is minus half a row, so the dot sits
                        ' between the two row centers; equal loads give a full row up, onto row
                        ' lookupY1.
                        dy = ((realLoad - lp2) / (lp1 - lp2)) * -(myHeight)

                    End If

                    y += dy

                    If myRect.Y >= 2 Then
                        cursorDotY(i) = y
                    Else
                        cursorDotY(i) = -10
                    End If
                Else

                    ' Single-row grids get a fixed y of 10, near the middle of an 18-pixel row
                    ' when no column headers are shown.
                    cursorDotY(i) = 10

                End If


            End If

        Next

    End Sub

    ''' <summary>
    ''' Draws nothing while offline or while idle control is disabled; the fuel and ignition grids
    ''' also need their own compensation enabled, and any other tag always draws.
    ''' </summary>
    Private Sub GridPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim flag As Boolean = False


        If Not ecuOnline Then
            Return
        End If

        ' The Tag is used both as the Select key and, late-bound, as the index into cursorDotX and
        ' cursorDotY.
        Dim temp As Object = CType(sender, simpleGrid).Tag

        Select Case temp
            Case GridTagEnum.Iac_FuelPosition
                If (engineData.iacFuelCompEnable > 0) Then
                    flag = True
                End If

            Case GridTagEnum.Iac_IgnCompensation
                If engineData.iacIgnCompEnable > 0 Then
                    flag = True
                End If

            Case Else
                flag = True

        End Select

        If flag And engineData.iacEnable > 0 Then
            ' Two diagonal lines, 10 pixels across, crossing at the stored dot to draw an X.
            e.Graphics.DrawLine(PenB2, cursorDotX(temp) - 5, cursorDotY(temp) - 5, cursorDotX(temp) + 5, cursorDotY(temp) + 5)
            e.Graphics.DrawLine(PenB2, cursorDotX(temp) - 5, cursorDotY(temp) + 5, cursorDotX(temp) + 5, cursorDotY(temp) - 5)
        End If
    End Sub

    ''' <summary>
    ''' The text box Tag picks the field: 0 is the output duration, converted with TimeToEcuUnits; 1
    ''' is the fuel percent, converted with PercentToEcuUnits; 2 is the IAC position, converted with
    ''' IacPositionToEcuUnits. Only a changed ECU value is saved, written and then reloaded, so the
    ''' box shows the value after conversion.
    ''' </summary>
    Private Sub bumpTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim flag As Boolean = False
        Dim x As Single
        Dim index As Integer
        Dim t As MyTextBox

        If setupFlag Then
            Return
        End If

        t = CType(sender, MyTextBox)
        index = CType(t.Tag, Integer)
        x = CSng(bumpText(index).SingleValue)

        Select Case index

            Case 0, 1, 2
                Select Case index

                    Case 0
                        Dim y As UInt16
                        y = TimeToEcuUnits(x)
                        If y <> engineData.iacBumpOutputDuration Then
                            engineData.iacBumpOutputDuration = y
                            flag = True
                        End If

                    Case 1
                        Dim y As Int16
                        y = PercentToEcuUnits(x)
                        If y <> engineData.iacBumpPercentFuel Then
                            engineData.iacBumpPercentFuel = y
                            flag = True
                        End If

                    Case 2
                        Dim y As Int16
                        y = IacPositionToEcuUnits(x)
                        If y <> engineData.iacBumpPosition Then
                            engineData.iacBumpPosition = y
                            flag = True
                        End If
                End Select

            Case Else
                MsgBox("bad index " & CStr(index))

        End Select

        If flag Then
            writeIdle(False)
            loadData()
        End If

    End Sub

    ''' <summary>
    ''' Checked is read before the setupFlag test, but nothing is stored until after it. Tags 0, 1,
    ''' 2 and 4 map to their bump flags.
    ''' </summary>
    Private Sub bumpCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim flag As Boolean = False
        Dim index As Integer
        Dim c As CheckBox
        Dim x As Byte

        c = CType(sender, CheckBox)
        index = CType(c.Tag, Integer)

        If bumpCheck(index).Checked Then
            x = 1
        Else
            x = 0
        End If


        If setupFlag Then
            Return
        End If

        Select Case index

            Case 0
                If x <> engineData.iacBumpEnable Then
                    engineData.iacBumpEnable = x
                    flag = True
                End If

            Case 1
                If x <> engineData.iacBumpInputInvertFlag Then
                    engineData.iacBumpInputInvertFlag = x
                    flag = True
                End If
            Case 2
                If x <> engineData.iacBumpOutputOnWithInputFlag Then
                    engineData.iacBumpOutputOnWithInputFlag = x
                    flag = True
                End If
            Case 3
            Case 4
                If x <> engineData.iacBumpOutputInvertFlag Then
                    engineData.iacBumpOutputInvertFlag = x
                    flag = True
                End If
            Case Else
                MsgBox("bad index " & CStr(index))
        End Select

        If flag Then
            ' Output assignments are settled first, so that fixOutputChannel may clear a
            ' conflicting channel before the idle settings are written and the other forms refresh
            ' their digital output lists.
            fixOutputChannel(0)
            writeIdle(False)
            updateAllFormsWithDigitalOutputs()
            loadData()
        End If


    End Sub

    ''' <summary>
    ''' While bump is enabled, claims the selected channel in digitalOutputType when it is OFF, and
    ''' then releases the bump type from every other channel. When bump is disabled, it releases
    ''' every bump channel. writeDigitalArrays runs only if some entry changed.
    ''' </summary>
    Private Sub fixOutputChannel(ByVal myFlag As Byte)
        Dim outputChannel As Byte
        Dim flag As Boolean = False


        If engineData.iacBumpEnable > 0 Then

            outputChannel = engineData.iacBumpOutputChannel

            If outputChannel <> IAC_BUMP_OUTPUT_NONE Then
                ' The channel is used as an index into digitalOutputType, so any value other than
                ' IAC_BUMP_OUTPUT_NONE must be in range.
                If engineData.digitalOutputType(outputChannel) <> DIGITAL_OUTPUT_TYPE_IAC_BUMP Then
                    If engineData.digitalOutputType(outputChannel) = DIGITAL_OUTPUT_TYPE_OFF Then
                        engineData.digitalOutputType(outputChannel) = DIGITAL_OUTPUT_TYPE_IAC_BUMP
                        flag = True
                    Else
                        frmMain.myMsgBox("This Output is currently being used!", myMsgBoxType.Critical)
                        ' Only a myFlag of 0, as passed by bumpCheckedChanged, clears the
                        ' conflicting channel and writes it back; with 1 the message is shown and
                        ' the form reloaded, but the channel stays.
                        If myFlag = 0 Then
                            engineData.iacBumpOutputChannel = IAC_BUMP_OUTPUT_NONE
                            writeIdle(False)
                        End If
                        loadData()
                    End If
                End If
            End If

            Dim i As Integer

            For i = 0 To UBound(engineData.digitalOutputType)
                If Not i = outputChannel Then
                    If engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_IAC_BUMP Then
                        engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OFF
                        flag = True
                    End If
                End If
            Next

        Else

            Dim i As Integer

            For i = 0 To UBound(engineData.digitalOutputType)

                If engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_IAC_BUMP Then
                    engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OFF
                    flag = True
                End If

            Next

        End If

        If flag Then
            writeDigitalArrays()
        End If


    End Sub

    ''' <summary>
    ''' Needs a selection: a SelectedIndex of -1 would make CByte throw an OverflowException. Tag 0
    ''' sets the input channel and tag 1 the output channel.
    ''' </summary>
    Private Sub bumpSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim flag As Boolean = False
        Dim index As Integer
        Dim temp As MyComboBox
        Dim x As Byte

        temp = CType(sender, MyComboBox)
        index = CType(temp.Tag, Integer)
        x = CByte(bumpCombo(index).SelectedIndex)

        If Not setupFlag Then
            Select Case index
                Case 0
                    If x <> engineData.iacBumpInputChannel Then
                        engineData.iacBumpInputChannel = x
                        flag = True
                    End If
                Case 1
                    If x <> engineData.iacBumpOutputChannel Then
                        ' A new output is accepted only when it is none or currently OFF;
                        ' otherwise a warning is shown and loadData puts the combo back to the
                        ' saved channel.
                        If x = IAC_BUMP_OUTPUT_NONE Then
                            flag = True
                        ElseIf engineData.digitalOutputType(x) = DIGITAL_OUTPUT_TYPE_OFF Then
                            flag = True
                        Else
                            frmMain.myMsgBox("This Output is Currently being used!", myMsgBoxType.Critical)
                            loadData()
                        End If
                    End If

                    If flag Then
                        engineData.iacBumpOutputChannel = x
                        ' fixOutputChannel(1) claims the new channel, frees the old one and leaves
                        ' the channel stored even on a conflict; the other forms are then told the
                        ' digital output use has changed.
                        fixOutputChannel(1)
                        writeDigitalArrays()
                        updateAllFormsWithDigitalOutputs()
                        flag = True
                    End If

                Case Else
                    MsgBox("bad index " & CStr(index))
            End Select

            If flag Then
                writeIdle(False)
                loadData()
            End If
        End If


    End Sub


  ''' <summary>
  ''' CInt rounds to the nearest whole number, and TrackBar.Value throws ArgumentOutOfRangeException
  ''' outside Minimum to Maximum, so callers must keep x within the track bar's range.
  ''' </summary>
  Public Sub updateIacManualPosition(ByVal x As Single)
    manualTrackBar.Value = CInt(x)
  End Sub
    

End Class
