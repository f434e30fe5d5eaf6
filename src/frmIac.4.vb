' Owner-draws the tab headers of iacTab and builds the set-point tab, where seven simpleGrid
' tables sit inside frame boxes and are shaded according to engine settings. configureSetpointTab
' creates every frame in the frame array and puts one grid in each of the first seven frames:
' park, load, temperature, target RPM, start, minimum and maximum position. It wires each grid to
' the shared focus and edit handlers, sizes the grids, and stacks the frames with afFrame(0)
' underneath. It ends by calling configureSetPointColor and then updateFrame, so the grids must
' exist before the colouring pass runs. configureSetPointColor turns engineData.iacEnable into the
' form-level gridColor and axisColor fields, then uses those fields and engineData.iacType to
' colour and enable the grids.
Partial Class frmIac
    Inherits System.Windows.Forms.Form


#Region " Draw Tab's Text "
    ''' <summary>
    ''' Paints one tab header per call, with e.Index choosing the page whose Text is drawn. The
    ''' event is raised only when iacTab is owner-drawn, so this routine is what puts each label on
    ''' screen.
    ''' </summary>
    Private Sub iacTab_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles iacTab.DrawItem
        Dim tb As TabControl
        Dim myFont As Font
        Dim sf As New StringFormat
        Dim r As Rectangle

        ' The sender is the tab control that raised the event, so its own font and pages are used
        ' rather than the form's.
        tb = CType(sender, TabControl)

        ' Make the text on the tab to be centered
        sf.Alignment = StringAlignment.Center
        ' With both alignments set to Center, the text is laid out around the middle of the
        ' rectangle passed to DrawString below, whatever the caption's length.
        sf.LineAlignment = StringAlignment.Center

        ' Store the text of the tab
        Dim s As String = tb.TabPages.Item(e.Index).Text

        ' Initialize the bounds of the individual tab
        r = New System.Drawing.Rectangle(e.Bounds.Left, _
                                            e.Bounds.Top, _
                                            e.Bounds.Width, _
                                            e.Bounds.Height)


        ' Check the state of the tab
        If (e.State = DrawItemState.Selected) Then
            ' Make the text bold to indicate selection
            myFont = New Font(tb.Font, FontStyle.Bold)
            ' The bold and regular branches use the same black brush, rectangle and format, so
            ' only the font weight tells the selected tab from the rest.
            e.Graphics.DrawString(s, myFont, Brushes.Black, r, sf)
        Else
            ' Used regular font since the tab is not being selected
            myFont = New Font(tb.Font, FontStyle.Regular)
            e.Graphics.DrawString(s, myFont, Brushes.Black, r, sf)
        End If
        ' A new Font and StringFormat are made on every paint, so both are disposed here. The
        ' shared Brushes.Black is not owned by this routine and is left alone.
        myFont.Dispose()
        sf.Dispose()

    End Sub
#End Region

    ''' <summary>
    ''' Builds the whole set-point tab: it creates new frames and grids each time, so a second call
    ''' would add another set of frames to setPointTab.
    ''' </summary>
    Private Sub configureSetpointTab()
        Dim w, h, x As Single
        Dim i, j As Integer

        ' The same colour choice is made again in configureSetPointColor, which is where the
        ' colours are actually applied to cells.
        If engineData.iacEnable > 0 Then
            ' IAC IS ENABLED
            gridColor = Color.Aquamarine
            axisColor = Color.SkyBlue
        Else
            ' IAC IS DISABLED, THEREFORE CHANGE COLOR TO GRAY
            gridColor = DISABLE_COLOR
            axisColor = DISABLE_COLOR
        End If

        ' fontSize8 is used for the form font and again for every cell style below, so all grids
        ' show Arial at one size.
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        ' UBound(frame) sets how many frame boxes are made. The code below indexes frames 0 to 6,
        ' so the array needs at least seven elements.
        For i = 0 To UBound(frame)
            ' Each frame box is created new and added to setPointTab, which holds it for layout
            ' from here on.
            frame(i) = New MyFrameBox
            'frame box
            setPointTab.Controls.Add(frame(i))
        Next

        '*************************************
        '*** INITIALIZATION FOR PARK GRID ****
        '*************************************
        parkGrid = New simpleGrid
        ' Adding the grid to frame(0) makes it a child of that frame, so its later Location of
        ' (10, 20) is measured from the frame's corner, not the tab's.
        frame(0).Controls.Add(parkGrid)
        With parkGrid
            ' All seven grids share the same GotFocus, CellBeginEdit and CellEndEdit handlers. The
            ' park, target RPM, start, minimum and maximum grids also get GridPaint; the load and
            ' temperature grids do not.
            AddHandler .GotFocus, AddressOf gridGotFocus
            AddHandler .CellBeginEdit, AddressOf gridCellBeginEdit
            AddHandler .CellEndEdit, AddressOf gridCellEndEdit
            AddHandler .Paint, AddressOf GridPaint

            ' Each grid gets a distinct Tag (1, 2, 3, 4, 5, 10, 11), which a shared handler can
            ' read from its sender to tell the grids apart.
            .Tag = 1

            '***************************************************
            '**** UDPATE INDIVIDUAL ROW AND COLUMN HEIGHT *****
            '***************************************************
            .RowCount = 4
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 18
            Next

            '***********************************************
            '**** UDPATE GRID SIZE DEPENDING ON THE ROWS ***
            '***********************************************
            h = .Rows(0).Height
            w = 50
            ' With 18-pixel rows and 50-pixel columns the grid is 50*8+8 = 408 wide and 18*4+4 =
            ' 76 tall, a few pixels beyond the 400 by 72 of cell area.
            .Size = New Point(w * 8 + 8, h * 4 + 4)

            '*******************************************************
            '**** UDPATE INDIVIDUAL HEIGHT OF COLUMNS DEPENDING ***
            '*** ON SIZE AND ALIGNMENT OF CELL VALUES ***
            '***********************************************
            For i = 0 To .ColumnCount - 1
                ' Width and style are set per cell on every row, so each cell carries its own
                ' Style rather than a column default.
                .Columns(i).Width = w
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' "F0" shows numeric cell values rounded to whole numbers; the format does not
                    ' change the stored values.
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
                Next
            Next
        End With

        '*************************************
        '*** INITIALIZATION FOR LOAD GRID ****
        '*************************************

        loadGrid = New simpleGrid
        frame(1).Controls.Add(loadGrid)
        With loadGrid
            AddHandler .GotFocus, AddressOf gridGotFocus
            AddHandler .CellBeginEdit, AddressOf gridCellBeginEdit
            AddHandler .CellEndEdit, AddressOf gridCellEndEdit

            .Tag = 2
            '***************************************************
            '**** UDPATE INDIVIDUAL ROW AND COLUMN HEIGHT *****
            '***************************************************
            .RowCount = 4
            .ColumnCount = 1
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            ' Unlike the park grid, this grid and the one-row grids below turn scroll bars off, so
            ' their size alone must fit every cell.
            .ScrollBars = ScrollBars.None
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 18
            Next
            '***********************************************
            '**** UDPATE GRID SIZE DEPENDING ON THE ROWS ***
            '***********************************************
            h = .Rows(0).Height
            w = 105
            ' One 105-pixel column gives a grid 110 wide and 76 tall, the same height as the park
            ' grid, so the load and park frames can share one height.
            .Size = New Point(w + 5, h * 4 + 4)

            '*******************************************************
            '**** UDPATE INDIVIDUAL HEIGHT OF COLUMNS DEPENDING ***
            '*** ON SIZE AND ALIGNMENT OF CELL VALUES ***
            '***********************************************
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = w
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
                Next
            Next
        End With

        '*************************************
        '***********************************************
        '*** INITIALIZATION FOR TEMPERATURE GRID ****
        '***********************************************
        tempGrid = New simpleGrid
        frame(2).Controls.Add(tempGrid)
        With tempGrid
            AddHandler .GotFocus, AddressOf gridGotFocus
            AddHandler .CellBeginEdit, AddressOf gridCellBeginEdit
            AddHandler .CellEndEdit, AddressOf gridCellEndEdit

            .Tag = 3

            '***************************************************
            '**** UDPATE INDIVIDUAL ROW AND COLUMN HEIGHT *****
            '***************************************************
            .RowCount = 1
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' A single 18-pixel row gives a grid height of 18+2 = 20. The width matches the park
            ' grid's 408, so all eight-column tables line up.
            .Rows(0).Height = 18

            '***********************************************
            '**** UDPATE GRID SIZE DEPENDING ON THE ROWS ***
            '***********************************************
            h = .Rows(0).Height
            w = 50
            .Size = New Point(w * 8 + 8, h + 2)

            '*******************************************************
            '**** UDPATE INDIVIDUAL HEIGHT OF COLUMNS DEPENDING ***
            '*** ON SIZE AND ALIGNMENT OF CELL VALUES ***
            '**********************************************
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = w
                ' The row bound comes from tempGrid.RowCount, which is 1, covering this grid's
                ' single row.
                For j = 0 To tempGrid.RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
                Next
            Next
        End With

        '**************************************************
        '*** INITIALIZATION FOR target RPM Grid ****
        '**************************************************
        targetRpmgrid = New simpleGrid
        frame(3).Controls.Add(targetRpmgrid)
        With targetRpmgrid
            AddHandler .GotFocus, AddressOf gridGotFocus
            AddHandler .CellBeginEdit, AddressOf gridCellBeginEdit
            AddHandler .CellEndEdit, AddressOf gridCellEndEdit
            AddHandler .Paint, AddressOf GridPaint

            .Tag = 4

            '***************************************************
            '**** UDPATE INDIVIDUAL ROW AND COLUMN HEIGHT *****
            '***************************************************
            .RowCount = 1
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Rows(0).Height = 18

            '***********************************************
            '**** UDPATE GRID SIZE DEPENDING ON THE ROWS ***
            '***********************************************
            h = .Rows(0).Height
            w = 50
            .Size = New Point(w * 8 + 8, h + 2)

            '*******************************************************
            '**** UDPATE INDIVIDUAL HEIGHT OF COLUMNS DEPENDING ***
            '*** ON SIZE AND ALIGNMENT OF CELL VALUES ***
            '**********************************************
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = w
                ' The row bound is read from tempGrid. Every cell is styled only while this grid
                ' and tempGrid both have one row.
                For j = 0 To tempGrid.RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
                Next
            Next
        End With

        '**************************************************
        '*** INITIALIZATION FOR START POSITION GRID ****
        '**************************************************
        startPositionGrid = New simpleGrid
        frame(4).Controls.Add(startPositionGrid)
        With startPositionGrid
            AddHandler .GotFocus, AddressOf gridGotFocus
            AddHandler .CellBeginEdit, AddressOf gridCellBeginEdit
            AddHandler .CellEndEdit, AddressOf gridCellEndEdit
            AddHandler .Paint, AddressOf GridPaint

            .Tag = 5
            '***************************************************
            '**** UDPATE INDIVIDUAL ROW AND COLUMN HEIGHT *****
            '***************************************************
            .RowCount = 1
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Rows(0).Height = 18

            '***********************************************
            '**** UDPATE GRID SIZE DEPENDING ON THE ROWS ***
            '***********************************************
            h = .Rows(0).Height
            w = 50
            .Size = New Point(w * 8 + 8, h + 2)

            '*******************************************************
            '**** UDPATE INDIVIDUAL HEIGHT OF COLUMNS DEPENDING ***
            '*** ON SIZE AND ALIGNMENT OF CELL VALUES ***
            '**********************************************
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = w
                For j = 0 To tempGrid.RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
                Next
            Next
        End With


        '**************************************************
        '*** INITIALIZATION FOR MIN POSITION POSITION GRID ****
        '**************************************************
        minPositionGrid = New simpleGrid
        frame(5).Controls.Add(minPositionGrid)
        With minPositionGrid
            AddHandler .GotFocus, AddressOf gridGotFocus
            AddHandler .CellBeginEdit, AddressOf gridCellBeginEdit
            AddHandler .CellEndEdit, AddressOf gridCellEndEdit
            AddHandler .Paint, AddressOf GridPaint

            ' Tags jump from 5 to 10 for the minimum grid and to 11 for the maximum grid, so any
            ' code reading Tag must expect these values.
            .Tag = 10

            '***************************************************
            '**** UDPATE INDIVIDUAL ROW AND COLUMN HEIGHT *****
            '***************************************************
            .RowCount = 1
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Rows(0).Height = 18

            '***********************************************
            '**** UDPATE GRID SIZE DEPENDING ON THE ROWS ***
            '***********************************************
            h = .Rows(0).Height
            w = 50
            .Size = New Point(w * 8 + 8, h + 2)

            '*******************************************************
            '**** UDPATE INDIVIDUAL HEIGHT OF COLUMNS DEPENDING ***
            '*** ON SIZE AND ALIGNMENT OF CELL VALUES ***
            '**********************************************
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = w
                For j = 0 To tempGrid.RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
                Next
            Next
        End With

        '**************************************************
        '*** INITIALIZATION FOR MAX POSITION POSITION GRID ****
        '**************************************************
        maxPositionGrid = New simpleGrid
        frame(6).Controls.Add(maxPositionGrid)
        With maxPositionGrid
            AddHandler .GotFocus, AddressOf gridGotFocus
            AddHandler .CellBeginEdit, AddressOf gridCellBeginEdit
            AddHandler .CellEndEdit, AddressOf gridCellEndEdit
            AddHandler .Paint, AddressOf GridPaint

            .Tag = 11

            '***************************************************
            '**** UDPATE INDIVIDUAL ROW AND COLUMN HEIGHT *****
            '***************************************************
            .RowCount = 1
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Rows(0).Height = 18

            '***********************************************
            '**** UDPATE GRID SIZE DEPENDING ON THE ROWS ***
            '***********************************************
            h = .Rows(0).Height
            w = 50
            .Size = New Point(w * 8 + 8, h + 2)

            '*******************************************************
            '**** UDPATE INDIVIDUAL HEIGHT OF COLUMNS DEPENDING ***
            '*** ON SIZE AND ALIGNMENT OF CELL VALUES ***
            '**********************************************
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = w
                For j = 0 To tempGrid.RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
                Next
            Next
        End With

        '**************************************
        '*** RELOCATION OF CONTROLS BELOW ***
        '**************************************
        parkGrid.Location = New Point(10, 20)
        loadGrid.Location = New Point(10, 20)
        tempGrid.Location = New Point(10, 20)
        targetRpmgrid.Location = New Point(10, 20)
        startPositionGrid.Location = New Point(10, 20)
        minPositionGrid.Location = New Point(10, 20)
        maxPositionGrid.Location = New Point(10, 20)

        '*********************************************
        '*** RESIZING OF FRAME CONTROL BELOW ***
        '*********************************************
        frame(0).Width = parkGrid.Width + 25
        ' x = 18+40 = 58 pixels, the height shared by every one-row frame, frame(2) included.
        x = tempGrid.Rows(0).Height + 40
        frame(3).Size = New Point(frame(0).Width, x)
        frame(4).Size = New Point(frame(0).Width, x)
        frame(5).Size = New Point(frame(0).Width, x)
        frame(6).Size = New Point(frame(0).Width, x)

        '*********************************************
        '*** RELOCATION OF FRAME CONTROL BELOW ***
        '*********************************************
        frame(0).Size = New Point(parkGrid.Width + 25, parkGrid.Bottom + 10)
        frame(1).Size = New Point(130, frame(0).Height)
        frame(2).Size = New Point(frame(0).Width, x)

        ' The one-row frames stack at x = 160 with 10-pixel gaps, their tops at 10, 78, 146 and
        ' 214, so frame(6) ends at 272. Each line reads the previous frame's Bottom, so the order
        ' cannot change.
        frame(3).Location = New Point(160, 10)
        frame(4).Location = New Point(160, frame(3).Bottom + 10)
        frame(5).Location = New Point(160, frame(4).Bottom + 10)
        frame(6).Location = New Point(160, frame(5).Bottom + 10)

        ' The load and park frames sit side by side at y = 282. frame(1) spans x 10 to 140 and
        ' frame(0) starts at 160, leaving a 20-pixel gap. frame(2) then follows at y = 282+106+10
        ' = 398.
        frame(1).Location = New Point(10, frame(6).Bottom + 10)
        frame(0).Location = New Point(160, frame(6).Bottom + 10)
        frame(2).Location = New Point(frame(0).Left, frame(0).Bottom + 10)

        ' afFrame(0) goes under the load frame at y = 282+106+10 = 398, with the same 130 width
        ' and a height of 100.
        afFrame(0).Location = New Point(10, frame(1).Bottom + 10)
        afFrame(0).Size = New Point(frame(1).Width, 100)

        ' Colouring needs the grids created above, and updateFrame runs last, once the layout is
        ' complete.
        configureSetPointColor()

        updateFrame()
    End Sub
    ''' <summary>
    ''' Recomputes gridColor and axisColor, shades every cell of each grid, and enables or disables
    ''' the editable grids. It touches all seven grids, so they must already exist.
    ''' </summary>
    Private Sub configureSetPointColor()
        Dim i, j As Integer

        ' For example, iacEnable = 1 with a used iacType gives Aquamarine for the table grids and
        ' SkyBlue for load and temperature. iacEnable = 0 paints everything DISABLE_COLOR but
        ' leaves the grids enabled, since Enabled depends only on iacType.
        If engineData.iacEnable > 0 Then
            ' IAC IS ENABLED
            gridColor = Color.Aquamarine
            axisColor = Color.SkyBlue
        Else
            ' IAC IS DISABLED, THEREFORE CHANGE COLOR TO GRAY
            gridColor = DISABLE_COLOR
            axisColor = DISABLE_COLOR
        End If

        ' When iacType equals IAC_TYPE_NOT_USED, the minimum, maximum, start, park and load grids
        ' turn DISABLE_COLOR whatever iacEnable holds. Otherwise they take gridColor, or axisColor
        ' for the load grid, and these may themselves be DISABLE_COLOR when iacEnable is 0 or
        ' less.
        With minPositionGrid
            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    If engineData.iacType = IAC_TYPE_NOT_USED Then
                        .Item(i, j).Style.BackColor = DISABLE_COLOR
                    Else
                        .Item(i, j).Style.BackColor = gridColor
                    End If
                Next
            Next
        End With

        With maxPositionGrid
            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    If engineData.iacType = IAC_TYPE_NOT_USED Then
                        .Item(i, j).Style.BackColor = DISABLE_COLOR
                    Else
                        .Item(i, j).Style.BackColor = gridColor
                    End If
                Next
            Next
        End With

        With startPositionGrid
            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    If engineData.iacType = IAC_TYPE_NOT_USED Then
                        .Item(i, j).Style.BackColor = DISABLE_COLOR
                    Else
                        .Item(i, j).Style.BackColor = gridColor
                    End If
                Next
            Next
        End With

        With parkGrid
            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    If engineData.iacType = IAC_TYPE_NOT_USED Then
                        .Item(i, j).Style.BackColor = DISABLE_COLOR
                    Else
                        .Item(i, j).Style.BackColor = gridColor
                    End If
                Next
            Next
        End With

        ' The target RPM cells always take gridColor and are never disabled below, so their
        ' shading follows iacEnable only.
        With targetRpmgrid
            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.BackColor = gridColor
                Next
            Next
        End With


        With loadGrid
            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    If engineData.iacType = IAC_TYPE_NOT_USED Then
                        .Item(i, j).Style.BackColor = DISABLE_COLOR
                    Else
                        .Item(i, j).Style.BackColor = axisColor
                    End If
                Next
            Next
        End With

        ' Temperature cells always use axisColor, and the temperature grid stays enabled whatever
        ' iacType holds.
        With tempGrid
            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.BackColor = axisColor
                Next
            Next
        End With

        ' Enabled mirrors the colouring: the five grids shaded by iacType are the ones switched
        ' off, while targetRpmgrid and tempGrid stay editable.
        If engineData.iacType = IAC_TYPE_NOT_USED Then
            loadGrid.Enabled = False
            parkGrid.Enabled = False
            startPositionGrid.Enabled = False
            minPositionGrid.Enabled = False
            maxPositionGrid.Enabled = False
        Else
            loadGrid.Enabled = True
            parkGrid.Enabled = True
            startPositionGrid.Enabled = True
            minPositionGrid.Enabled = True
            maxPositionGrid.Enabled = True
        End If

    End Sub

End Class
