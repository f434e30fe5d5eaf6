' Builds the PWM editor's whole interface in code. On the left are an enable checkbox, a read-only
' value grid and an info box. On the right is a tab control with a set-point table page, an
' advanced arm/start page and, when pwmClosedLoopEnableFlag is set, a closed-loop page. SetupFrame
' creates each control, adds it to its parent, styles it and attaches the form's handlers. It then
' positions most controls from the Right, Bottom or Width of ones already placed, so statements
' that set sizes must stay ahead of those that read them. The helper calls near the end
' (setupCtrlLimtis, setupLables, upDataInfoText, setupEnables) come after the controls they follow
' have been created and stored in the form's fields.
Partial Public Class frmPwm
  Inherits System.Windows.Forms.Form

#Region "Setup Frame"

  ''' <summary>
  ''' Each call creates a new set of controls and adds it to the form. pwmClosedLoopEnableFlag and
  ''' ClientSize are read once here, so both must hold their final values before this runs.
  ''' </summary>
  Private Sub SetupFrame()

    ' width and height are scratch values reused across the grids, and later code depends on what
    ' they still hold. For example, frame(2)'s height reads the height left over from the yGrid
    ' setup.
    Dim i, j, ii As Integer
    ' These Singles are passed to integer Point constructors and assigned as Sizes, which relies
    ' on Visual Basic's implicit narrowing conversions.
    Dim width, height As Single

    ' The form font is set before any children are created, so controls that never set a Font
    ' inherit this one.
    Font = New Font("Arial", fontSize8, FontStyle.Regular)

#Region "Top"

    ' The checkbox sits at the top of the left column, and dataGrid is later placed 5 pixels below
    ' its Bottom.
    pwmEnable = New CheckBox() : Controls.Add(pwmEnable)
    pwmEnable.Text = "Enable"
    With pwmEnable
      .Location = New Point(10, 5)
    End With
    AddHandler pwmEnable.CheckedChanged, AddressOf pwmEnableCheckChanged


#End Region


    pwmTabControl = New TabControl() : Controls.Add(pwmTabControl)
    With pwmTabControl
      .Appearance = TabAppearance.Normal
      ' OwnerDrawFixed with Fixed size mode gives every tab header the same 100x20 size, and
      ' header painting is done through the DrawItem event.
      .DrawMode = TabDrawMode.OwnerDrawFixed
      .SizeMode = TabSizeMode.Fixed
      .ItemSize = New System.Drawing.Size(100, 20)
    End With


    basicTab = New TabPage() : pwmTabControl.Controls.Add(basicTab)
    basicTab.Text = "Set Point"

    advancedTab = New TabPage() : pwmTabControl.Controls.Add(advancedTab)
    advancedTab.Text = "Advanced"

    ' The page is always created so the closed-loop controls have a parent. It joins the tab
    ' control, and gets its caption, only when pwmClosedLoopEnableFlag is set; otherwise those
    ' controls exist but are never shown.
    closedLoopTab = New TabPage()
    If pwmClosedLoopEnableFlag Then
      pwmTabControl.Controls.Add(closedLoopTab)
      closedLoopTab.Text = "Closed Loop"
    End If

    '#Region "grid"

    dataGrid = New simpleGrid() : Controls.Add(dataGrid)
    With dataGrid
      .RowCount = 9
      .ColumnCount = 2
      .RowHeadersVisible = False
      .ColumnHeadersVisible = False
      .Visible = True
      .ScrollBars = ScrollBars.None
      ' The grid is disabled, so it only displays values and cannot be edited or focused.
      .Enabled = False

      ' The control size is summed from the rows and columns plus one pixel each, so it fits the
      ' cells exactly: 9 rows of 24 give 225 high, and 160+1+100+1 gives 262 wide.
      height = 0
      For i = 0 To .RowCount - 1
        .Rows(i).Height = 24
        height = height + .Rows(i).Height + 1
      Next
      .Columns(0).Width = 160
      .Columns(1).Width = 100
      width = 0
      For i = 0 To .ColumnCount - 1
        width = width + .Columns(i).Width + 1
      Next
      .ClearSelection()
      .Size = New Point(width, height)
      ' Item takes (column, row), which is why i walks columns. "F0" shows numbers with no
      ' decimals, so 12.6 appears as 13.
      For i = 0 To .ColumnCount - 1
        For j = 0 To .RowCount - 1
          .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
          .Item(i, j).Style.Format = "F0"
          .Item(i, j).Style.BackColor = Color.Blue
          .Item(i, j).Style.ForeColor = Color.White
          .Item(i, j).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
          ' Selection colours copy the normal colours, so a selected cell looks the same as any
          ' other cell.
          .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
          .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor
        Next
      Next
    End With


    '#Region "Closed Loop"

    ctrlFrame = New MyFrameBox() : closedLoopTab.Controls.Add(ctrlFrame)
    ' VisibleChanged on the closed-loop frame fires when its tab page is shown or hidden.
    AddHandler ctrlFrame.VisibleChanged, AddressOf ctrlFrameVisibleChanged
    With ctrlFrame
      .Text = ""
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End With

    ctrlEnable = New CheckBox() : ctrlFrame.Controls.Add(ctrlEnable)
    With ctrlEnable
      .Text = "Enable Closed Loop Control"
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      .AutoSize = True
    End With
    AddHandler ctrlEnable.CheckedChanged, AddressOf ctrlEnableCheckChanged

    ctrlTypelabel = New Label() : ctrlFrame.Controls.Add(ctrlTypelabel)
    With ctrlTypelabel
      .AutoSize = True
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End With
    ctrlTypelabel.Text = "Closed Loop Parameter"

    ctrlType = New MyComboBox() : ctrlFrame.Controls.Add(ctrlType)
    With ctrlType
      .Width = 130
      .MyFormatFlag = TextFormatFlags.HorizontalCenter
      ' updateNames runs before the SelectedIndexChanged handler is attached below, so any index
      ' change it causes does not reach ctrlTypeSelectedIndexChanged.
      updateNames()
    End With
    AddHandler ctrlType.SelectedIndexChanged, AddressOf ctrlTypeSelectedIndexChanged

    ' The loop length follows the array's declared bound, but the code below fills indices 0 and
    ' 1, so ctrlCombo needs at least two elements. Tag lets the shared handler tell the combos
    ' apart.
    For i = 0 To UBound(ctrlCombo)
      ctrlCombo(i) = New MyComboBox() : ctrlFrame.Controls.Add(ctrlCombo(i))
      With ctrlCombo(i)
        .Items.Clear()
        .MyFormatFlag = TextFormatFlags.HorizontalCenter
        .Width = 130
        .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        .Tag = i
      End With
      AddHandler ctrlCombo(i).SelectedIndexChanged, AddressOf ctrlComboSelectedIndexChanged
      ctrlComboLabel(i) = New Label() : ctrlFrame.Controls.Add(ctrlComboLabel(i))
      With ctrlComboLabel(i)
        .AutoSize = True
        .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      End With
    Next

    ' Items are added in array order, so a combo's SelectedIndex is the position in
    ' pwmDirectionArray or filterTypeArray.
    For i = 0 To UBound(pwmDirectionArray)
      ctrlCombo(0).Items.Add(pwmDirectionArray(i))
    Next
    ctrlComboLabel(0).Text = "Increase in PWM Duty Cycle"

    For i = 0 To UBound(filterTypeArray)
      ctrlCombo(1).Items.Add(filterTypeArray(i))
    Next
    ctrlComboLabel(1).Text = "Filter"


    ' The captions below write indices 0 to 4, so ctrlTextLabel must have at least five elements.
    For i = 0 To UBound(ctrlTextLabel)
      ctrlTextLabel(i) = New Label() : ctrlFrame.Controls.Add(ctrlTextLabel(i))
      With ctrlTextLabel(i)
        .AutoSize = True
        .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      End With
    Next

    ctrlTextLabel(0).Text = "Max PWM (%)"
    ctrlTextLabel(1).Text = "Min PWM (%)"
    ctrlTextLabel(2).Text = "Gain P"
    ctrlTextLabel(3).Text = "Gain I"
    ctrlTextLabel(4).Text = "Gain D"

    ' Each box's Tag is its index, which ctrlTextLostFocus uses to tell which value was edited.
    ' Values are taken on LostFocus rather than per keystroke. The layout loop further down
    ' indexes ctrlTextLabel with this array's indices.
    For i = 0 To UBound(ctrlText)
      ctrlText(i) = New MyTextBox() : ctrlFrame.Controls.Add(ctrlText(i))
      With ctrlText(i)
        .Width = 130
        .TextAlign = HorizontalAlignment.Center
        .Tag = i
      End With
      AddHandler ctrlText(i).LostFocus, AddressOf ctrlTextLostFocus
    Next

    '#End Region


#Region "frames"
    ' frame(0) holds the 8x8 table. frame(1), captioned "y Axis", holds xGrid, a single 8-row
    ' column. frame(2), captioned "x Axis", holds yGrid, a single 8-column row.
    frame(0) = New MyFrameBox() : basicTab.Controls.Add(frame(0))
    frame(1) = New MyFrameBox() : basicTab.Controls.Add(frame(1))
    frame(1).Text = "y Axis"
    frame(2) = New MyFrameBox() : basicTab.Controls.Add(frame(2))
    frame(2).Text = "x Axis"

    grid = New MyOtherDataGridView() : frame(0).Controls.Add(grid)
    With grid
      .RowCount = 8
      .ColumnCount = 8
      .RowHeadersVisible = False
      .ColumnHeadersVisible = False
      .Visible = True
      ' The size comes from the default row height: 50-pixel columns give 8*50+8 = 408 wide, and
      ' the 8 extra pixels in each direction leave room for the edges.
      height = .Rows(0).Height
      width = 50
      .Size = New Point(width * 8 + 8, height * 8 + 8)
      For i = 0 To .ColumnCount - 1
        .Columns(i).Width = width
        For j = 0 To .RowCount - 1
          .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
          .Item(i, j).Style.Format = "F0"
        Next
      Next
    End With

    xGrid = New MyOtherDataGridView() : frame(1).Controls.Add(xGrid)
    With xGrid
      .RowCount = 8
      .ColumnCount = 1
      .RowHeadersVisible = False
      .ColumnHeadersVisible = False
      .Visible = True
      .ScrollBars = ScrollBars.None
      height = .Rows(0).Height
      width = 105
      .Size = New Point(width + 5, height * 8 + 8)
      For i = 0 To .ColumnCount - 1
        .Columns(i).Width = width
        For j = 0 To .RowCount - 1
          .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
          .Item(i, j).Style.Format = "F0"
        Next
      Next
    End With

    yGrid = New MyOtherDataGridView() : frame(2).Controls.Add(yGrid)
    With yGrid
      .RowCount = 1
      .ColumnCount = 8
      .RowHeadersVisible = False
      .ColumnHeadersVisible = False
      .Visible = True
      .ScrollBars = ScrollBars.None
      ' yGrid takes its row height from xGrid, and height keeps that single-row value until
      ' frame(2) is sized below.
      height = xGrid.Rows(0).Height
      width = 50
      .Size = New Point(width * 8 + 8, height + 8)
      For i = 0 To .ColumnCount - 1
        .Columns(i).Width = width
        For j = 0 To .RowCount - 1
          .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
          .Item(i, j).Style.Format = "F0"
        Next
      Next
    End With


    ' The grids sit 45 pixels down in frame(0) and frame(1), which leaves the y=20 slot in
    ' frame(1) for typeCombo(0).
    grid.Location = New System.Drawing.Point(10, 45)
    xGrid.Location = New System.Drawing.Point(10, 45)
    yGrid.Location = New System.Drawing.Point(10, 20)

    xGrid.Width = frame(1).Width - 20
    xGrid.Columns(0).Width = xGrid.Width - 10

#End Region

    ' dataGrid anchors the left column; the tab control and infoText are both placed from its
    ' Right and Bottom.
    dataGrid.Location = New Point(10, pwmEnable.Bottom + 5)

    ctrlFrame.Location = New Point(10, 10)

    ctrlFrame.Width = 680
    ctrlFrame.Height = 300

#Region "Placment"
    ' With dataGrid at x 10 and width 262, the tab control starts at 282 with width
    ' ClientSize.Width-292. Its right edge therefore lands at ClientSize.Width-10, and its height
    ' leaves a 10-pixel margin at the bottom.
    pwmTabControl.Location = New Point(dataGrid.Right + 10, 10)
    pwmTabControl.Height = ClientSize.Height - 20
    pwmTabControl.Width = ClientSize.Width - dataGrid.Width - 30

    frame(1).Location = New System.Drawing.Point(10, 10)
    ' frame(0) wraps the 408-pixel grid as 433 wide. frame(1) takes the same height at a fixed 200
    ' wide, and frame(2) sits under frame(0) with the same width.
    frame(0).Size = New Point(grid.Width + 25, grid.Bottom + 10)
    frame(1).Size = New Point(200, frame(0).Height)
    frame(0).Location = New System.Drawing.Point(frame(1).Right + 10, 10)
    frame(2).Location = New System.Drawing.Point(frame(0).Left, frame(0).Bottom + 10)
    ' height still holds one xGrid row height here, so frame(2) is one row plus 70 pixels for
    ' yGrid and the combo beneath it.
    frame(2).Size = New Point(frame(0).Width, height + 70)
#End Region


#Region "Type Combo"

    ' Both selectors get the same item list in pwmTypeArray order. Tag tells the shared
    ' SelectedIndexChanged and MouseClick handlers which axis fired.
    For i = 0 To 1
      typeCombo(i) = New MyComboBox
      typeCombo(i).Items.Clear()
      typeCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
      typeCombo(i).Tag = i
      For ii = 0 To UBound(pwmTypeArray)
        typeCombo(i).Items.Add(pwmTypeArray(ii))
      Next
    Next

    ' frame(1) is already 200 wide at this point, so both combos become 180 wide.
    typeCombo(0).Width = frame(1).Width - 20
    typeCombo(1).Width = typeCombo(0).Width

    AddHandler typeCombo(0).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
    AddHandler typeCombo(1).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
    AddHandler typeCombo(0).MouseClick, AddressOf typeComboMouseClick
    AddHandler typeCombo(1).MouseClick, AddressOf typeComboMouseClick

    frame(1).Controls.Add(typeCombo(0))
    typeCombo(0).Location = New System.Drawing.Point(10, 20)
    frame(2).Controls.Add(typeCombo(1))
    ' The combo is centred in frame(2) with Single division. For example, 433/2-180/2 = 126.5,
    ' which converts to 126 because Visual Basic rounds halves to even.
    typeCombo(1).Location = New Point(frame(2).Width / 2 - typeCombo(1).Width / 2, yGrid.Top + yGrid.Height + 10)

    AddHandler grid.GotFocus, AddressOf gridGotFocus
    AddHandler xGrid.GotFocus, AddressOf xgridGotFocus
    AddHandler yGrid.GotFocus, AddressOf ygridGotFocus

#End Region

#Region "Auto Fill"

    ' The Auto Fill frame sits under frame(1) at frame(1)'s width and frame(2)'s height, so its
    ' bottom edge lines up with frame(2). Max starts at 100.0 and Min at 0.0, and both boxes get
    ' limits of -30000 to 30000.
    afFrame = New MyFrameBox() : basicTab.Controls.Add(afFrame)
    afFrame.Text = "Auto Fill"

    afFrame.Location = New System.Drawing.Point(frame(1).Left, frame(1).Bottom + 10)
    afFrame.Size = New Point(frame(1).Width, frame(2).Height)


    For i = 0 To 1
      afButton(i) = New Button() : afFrame.Controls.Add(afButton(i))
      afButton(i).AutoSize = True
      afButton(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
      ' Tag 0 is the "y Axis" button and Tag 1 the "x Axis" button, so afbuttonClick can read
      ' which axis to fill from the sender.
      afButton(i).Tag = i
      AddHandler afButton(i).Click, AddressOf afbuttonClick

      afText(i) = New MyTextBox() : afFrame.Controls.Add(afText(i))
      afText(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
      afText(i).TextAlign = HorizontalAlignment.Center
      afText(i).myMaxValue = 30000
      afText(i).myMinValue = -30000

      afLabel(i) = New Label() : afFrame.Controls.Add(afLabel(i))
      afLabel(i).AutoSize = True
      afLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
    Next


    afLabel(0).Text = "Max"
    afLabel(1).Text = "Min"
    afButton(0).Text = "y Axis"
    afButton(1).Text = "x Axis"
    afButton(0).Width = 40
    afButton(1).Width = 40
    afText(0).Width = 65
    afText(1).Width = 65
    afText(0).Text = "100.0"
    afText(1).Text = "0.0"

    afLabel(0).Location = New Point(10, 15)
    afLabel(1).Location = New Point(10, 40)
    afButton(0).Location = New Point(10, 60)
    afButton(1).Location = New Point(afButton(0).Right + 10, 60)
    ' Each text box is raised by LabelToTextBoxOffset against its label's top, the same offset
    ' used for every label and input pair on the form.
    afText(0).Location = New Point(60, 15 - LabelToTextBoxOffset)
    afText(1).Location = New Point(60, 40 - LabelToTextBoxOffset)

#End Region


#Region "Closed Loop Control"

    ' Closed-loop rows are stacked 15 pixels below the previous row's label, and every input
    ' column is aligned to ctrlType.Left. That column sits 50 pixels past the auto-sized
    ' ctrlTypelabel, so changing that caption moves every input.
    ctrlEnable.Location = New Point(10, 15)

    ctrlTypelabel.Location = New Point(10, ctrlEnable.Bottom + 10)
    ctrlType.Location = New Point(ctrlTypelabel.Right + 50, ctrlTypelabel.Top - LabelToTextBoxOffset)


    ctrlComboLabel(0).Location = New Point(10, ctrlTypelabel.Bottom + 15)
    ctrlComboLabel(1).Location = New Point(ctrlComboLabel(0).Left, ctrlComboLabel(0).Bottom + 15)

    ctrlCombo(0).Location = New Point(ctrlType.Left, ctrlComboLabel(0).Top - LabelToTextBoxOffset)
    ctrlCombo(1).Location = New Point(ctrlType.Left, ctrlComboLabel(1).Top - LabelToTextBoxOffset)

    ctrlTextLabel(0).Location = New Point(10, ctrlComboLabel(1).Bottom + 15)
    For i = 1 To UBound(ctrlTextLabel)
      ctrlTextLabel(i).Location = New Point(10, ctrlTextLabel(i - 1).Bottom + 15)
    Next

    For i = 0 To UBound(ctrlText)
      ctrlText(i).Location = New Point(ctrlType.Left, ctrlTextLabel(i).Top - LabelToTextBoxOffset)
    Next

#End Region

    ' These helpers run only after all the grids and closed-loop controls they follow have been
    ' created.
    setupCtrlLimtis()

    setupLables()

    ' infoText fills the rest of the left column: its top is dataGrid.Bottom+10 and its height is
    ' ClientSize.Height-dataGrid.Bottom-20, which leaves a 10-pixel bottom margin.
    infoText = New TextBox() : Controls.Add(infoText)
    With infoText
      .Multiline = True
      .ScrollBars = ScrollBars.Vertical
      .ReadOnly = True
      .TabStop = False
      .Location = New Point(10, dataGrid.Bottom + 10)
      .Width = dataGrid.Width
      .Height = ClientSize.Height - dataGrid.Bottom - 20
    End With
    ' The text is filled only after infoText has been created.
    upDataInfoText()

#Region "Advanced tab"

    advancedInfo = New Label() : advancedTab.Controls.Add(advancedInfo)
    With advancedInfo
      .AutoSize = True
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      .Text = "Some PWM outputs require arm/start conditions. (i.e. Nitrous Control)" & vbCrLf
      .Location = New Point(10, 20)
    End With


    For i = 0 To UBound(advancedLabel)
      advancedLabel(i) = New Label() : advancedTab.Controls.Add(advancedLabel(i))
      With advancedLabel(i)
        .AutoSize = True
        .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      End With
    Next

    advancedLabel(0).Text = "Arm Condition"
    advancedLabel(0).Location = New Point(10, advancedInfo.Bottom + 20)
    advancedLabel(1).Text = "Start Condition"
    advancedLabel(1).Location = New Point(10, advancedLabel(0).Bottom + 20)


    For i = 0 To UBound(advancedChannel)
      advancedChannel(i) = New MyComboBox() : advancedTab.Controls.Add(advancedChannel(i))
      With advancedChannel(i)
        .Tag = i
        .Items.Clear()
        .MyFormatFlag = TextFormatFlags.HorizontalCenter
        .Width = 200
        For ii = 0 To UBound(pwmArmStartTypeArray)
          .Items.Add(pwmArmStartTypeArray(ii))
        Next
        AddHandler .SelectedIndexChanged, AddressOf advancedChannelSelectedIndexChanged
      End With
    Next

    ' Both channel combos take their x from the first label's Right, so the two rows share one
    ' column.
    advancedChannel(0).Location = New Point(advancedLabel(0).Right + 20, advancedLabel(0).Top - LabelToTextBoxOffset)
    advancedChannel(1).Location = New Point(advancedLabel(0).Right + 20, advancedLabel(1).Top - LabelToTextBoxOffset)

    ' Condition combos start empty. Each is placed from the matching advancedChannel, so this
    ' array must not have more elements than advancedChannel.
    For i = 0 To UBound(advancedCondition)
      advancedCondition(i) = New MyComboBox() : advancedTab.Controls.Add(advancedCondition(i))
      With advancedCondition(i)
        .Tag = i
        .Items.Clear()
        .MyFormatFlag = TextFormatFlags.HorizontalCenter
        .Width = 100
        advancedCondition(i).Location = New Point(advancedChannel(i).Right + 20, advancedChannel(i).Top)
        AddHandler .SelectedIndexChanged, AddressOf advancedConditionSelectedIndexChanged
      End With
    Next

    ' Each value box is placed from the matching advancedCondition, with the same Tag index and
    ' limits of -30000 to 30000.
    For i = 0 To UBound(advancedText)
      advancedText(i) = New MyTextBox() : advancedTab.Controls.Add(advancedText(i))
      With advancedText(i)
        .Tag = i
        .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        .TextAlign = HorizontalAlignment.Center
        .Width = 100
        advancedText(i).Location = New Point(advancedCondition(i).Right + 20, advancedCondition(i).Top)
        .myMaxValue = 30000
        .myMinValue = -30000
        AddHandler .LostFocus, AddressOf advancedTextLostFocus
      End With
    Next


    ' This label is not AutoSize, so the text box beside it is placed from the label's default
    ' width.
    advancedDisableLabel = New Label() : advancedTab.Controls.Add(advancedDisableLabel)
    With advancedDisableLabel
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      .Text = "Disable PWM Value"
      .Location = New Point(10, advancedCondition(1).Bottom + 20)
    End With

    advancedDisableText = New MyTextBox() : advancedTab.Controls.Add(advancedDisableText)
    With advancedDisableText
      .myMinValue = 0
      .myMaxValue = 100
      .myFormat = "F1"
      .Width = 100
      .TextAlign = HorizontalAlignment.Center
      ' The y repeats the label's own top expression minus the offset, so label and box stay
      ' aligned even if the label moves.
      .Location = New Point(advancedDisableLabel.Right + 20, (advancedCondition(1).Bottom + 20) - LabelToTextBoxOffset)
      AddHandler .LostFocus, AddressOf advancedDisabletextLostFocus
    End With


#End Region

#Region "FeedForward"

    ' The feed-forward frame sits inside ctrlFrame, level with ctrlEnable and 20 pixels right of
    ' the combo column, so it only appears on the closed-loop page.
    ffFrame = New MyFrameBox() : ctrlFrame.Controls.Add(ffFrame)
    With ffFrame
      .Text = "Feed Forward"
    End With


    For i = 0 To UBound(myFrame)
      myFrame(i) = New MyFrameBox : ffFrame.Controls.Add(myFrame(i))
      myGrid(i) = New MyOtherDataGridView() : myFrame(i).Controls.Add(myGrid(i))
      With myGrid(i)
        .Tag = i
        .Location = New Point(10, 20)
        ' Tag identifies the grid in the shared GotFocus and cell edit handlers.
        AddHandler .GotFocus, AddressOf myGridGotFocus
        AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
        AddHandler .CellEndEdit, AddressOf myGridEndEdit
        .RowCount = 1
        .ColumnCount = 8
        .Visible = True
      End With
    Next

    myFrame(0).Text = "PWM Dyty Cycle (%) "

    ' The second pass reshapes each grid to 1x4, replacing the 8 columns set above. Four 60-pixel
    ' columns give 244 wide and one row height plus 4 high.
    For i = 0 To UBound(myGrid)
      With myGrid(i)
        .RowCount = 1
        .ColumnCount = 4
        .RowHeadersVisible = False
        .ColumnHeadersVisible = False
        .Visible = True
        .ScrollBars = ScrollBars.None
        height = xGrid.Rows(0).Height
        width = 60
        .Size = New Point(width * 4 + 4, height + 4)
        For j = 0 To .ColumnCount - 1
          .Columns(j).Width = width
          For ii = 0 To .RowCount - 1
            .Item(j, ii).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Item(j, ii).Style.Format = "F0"
            If i = 0 Then
            Else
            End If
          Next
        Next
      End With
    Next

    For i = 0 To UBound(myFrame)
      myFrame(i).Size = New Point(myGrid(i).Width + 20, myGrid(i).Height + 35)
    Next

    ' The height fits both sub-frames plus 60 pixels for spacing and 90 for the Auto Fill frame
    ' placed under myFrame(1).
    ffFrame.Size = New Point(myFrame(0).Width + 20, (myFrame(0).Height * 2) + 60 + 90)
    ffFrame.Location = New Point(ctrlCombo(0).Right + 20, ctrlEnable.Top)
    myFrame(0).Location = New Point(10, 20)
    myFrame(1).Location = New Point(myFrame(0).Left, myFrame(0).Bottom + 20)

    ' The second Auto Fill frame reuses afFrame's width and height. It starts at Max 5.0 and Min
    ' 0.0, and only the "Go" button is left visible.
    afFrame1 = New MyFrameBox() : ffFrame.Controls.Add(afFrame1)
    afFrame1.Text = "Auto Fill"

    afFrame1.Location = New System.Drawing.Point(myFrame(1).Left, myFrame(1).Bottom + 10)
    afFrame1.Size = New Point(frame(1).Width, frame(2).Height)


    For i = 0 To 1
      afButton1(i) = New Button() : afFrame1.Controls.Add(afButton1(i))
      afButton1(i).AutoSize = True
      afButton1(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
      afButton1(i).Tag = i
      AddHandler afButton1(i).Click, AddressOf afbutton1Click

      afText1(i) = New MyTextBox() : afFrame1.Controls.Add(afText1(i))
      afText1(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
      afText1(i).TextAlign = HorizontalAlignment.Center
      afText1(i).myMaxValue = 30000
      afText1(i).myMinValue = -30000

      afLabel1(i) = New Label() : afFrame1.Controls.Add(afLabel1(i))
      afLabel1(i).AutoSize = True
      afLabel1(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
    Next


    afLabel1(0).Text = "Max"
    afLabel1(1).Text = "Min"
    afButton1(0).Text = "Go"
    afButton1(1).Text = "x Axis"
    afButton1(0).Width = 40
    afButton1(1).Width = 40
    afText1(0).Width = 65
    afText1(1).Width = 65
    afText1(0).Text = "5.0"
    afText1(1).Text = "0.0"

    afLabel1(0).Location = New Point(10, 15)
    afLabel1(1).Location = New Point(10, 40)
    afButton1(0).Location = New Point(10, 60)
    afButton1(1).Location = New Point(afButton(0).Right + 10, 60)
    afText1(0).Location = New Point(60, 15 - LabelToTextBoxOffset)
    afText1(1).Location = New Point(60, 40 - LabelToTextBoxOffset)
    afButton1(1).Visible = False

#End Region

    ' setupEnables runs last, after every control it can affect exists.
    setupEnables()

    ' A DataGridView selects its first cell by default, so each editable grid is cleared to start
    ' with no highlighted cell.
    xGrid.ClearSelection()
    yGrid.ClearSelection()
    grid.ClearSelection()
    myGrid(0).ClearSelection()
    myGrid(1).ClearSelection()

  End Sub

#End Region

End Class
