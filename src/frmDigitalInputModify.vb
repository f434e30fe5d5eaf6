' Lets the user set how seven digital inputs adjust fuel and ignition, next to a read-only grid
' showing the live compensation and the state of each input. The constructor builds every control
' in setupFrame. SetupWindow then restores the saved placement, lays the controls out with
' moveForm and fills them from frmGlobal.engineData with loadData, keeping setupFlag raised so the
' change handlers do not write those values back. After that, each handler copies an edit into
' frmGlobal.engineData and calls frmEthernet.WriteDigitalInputComp. The public updateGrid
' refreshes the grid from frmGlobal.ecuOnline, engineData, compFactors and realTimeData, and
' window placement and focus are shared through frmGlobal using windowNumber as the slot.
Partial Public Class frmDigitalInputModify

    ''' <summary>
    ''' Slot in frmGlobal.saveWindow for this form, set to 87 in the constructor; frmActivated
    ''' writes the same literal 87 to windowWithFocus.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True while controls are built or reloaded for display; every edit handler checks it, so
    ''' values set by code on Checked, SelectedIndex or Text are not copied into engineData or sent.
    ''' </summary>
    Dim setupFlag As Boolean

    Dim fuelFrame As MyFrameBox
    Dim fuelEnable As CheckBox
    ''' <summary>
    ''' An upper bound of 6 gives seven elements, one per digital input, and the same holds for
    ''' every other (6) array in this form.
    ''' </summary>
    Dim fuelText(6) As MyTextBox
    Dim fuelLabel(6) As Label
    Dim fuelInvertCheckBox(6) As CheckBox
    Dim fuelFilter As MyComboBox
    Dim fuelFilterLabel As Label

    Dim ignFrame As MyFrameBox
    Dim ignEnable As CheckBox
    Dim ignText(6) As MyTextBox
    Dim ignlabel(6) As Label
    Dim ignInvertCheckBox(6) As CheckBox
    Dim ignFilter As MyComboBox
    Dim ignFilterLabel As Label

    ''' <summary>
    ''' Status grid whose rows are addressed by the DATA_ROW constants; row 3 gets no label and acts
    ''' as a spacer, and column 1 holds the values.
    ''' </summary>
    Dim dataGrid As simpleGrid
    Const DATA_ROW_FUEL As Integer = 0
    Const DATA_ROW_IGN As Integer = 1
    Const DATA_ROW_CUT As Integer = 2
    ''' <summary>
    ''' Rows 4 to 10 hold inputs 1 to 7, so the input at 0-based index i is shown in row
    ''' DATA_ROW_DI_1 + i.
    ''' </summary>
    Const DATA_ROW_DI_1 As Integer = 4
    Const DATA_ROW_DI_2 As Integer = 5
    Const DATA_ROW_DI_3 As Integer = 6
    Const DATA_ROW_DI_4 As Integer = 7
    Const DATA_ROW_DI_5 As Integer = 8
    Const DATA_ROW_DI_6 As Integer = 9
    Const DATA_ROW_DI_7 As Integer = 10

    Dim cutFrame As MyFrameBox
    Dim cutEnable As CheckBox
    Dim cutText(6) As MyTextBox
    Dim cutlabel(6) As Label
    Dim cutInvertCheckBox(6) As CheckBox
    Dim cutFilter As MyComboBox
    Dim cutFilterLabel As Label

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        setupFlag = True
        ' setupFlag is already True when setupFrame wires the handlers, and it stays True until
        ' SetupWindow finishes loadData, so nothing built here can write to engineData.
        Call setupFrame()
        windowNumber = 87
        Me.Text = "Digital Inputs Modify Fuel/Ignition"
        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Tells the shared code that this form has focus; frmDeactivate resets the value to 0.
        frmGlobal.windowWithFocus = 87
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0

    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the saved open flag; closes for other reasons leave the
        ' flag as it was, while the window state is saved in every case.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' the same instance and its controls remain for a later SetupWindow.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()

        ' Raised before loadData so the assignments made there to Checked, SelectedIndex and Text
        ' do not trigger writes; it is lowered only as the last step.
        setupFlag = True

        frmGlobal.saveWindow(windowNumber).open = True
        ' The saved position and the fixed 765 x 320 client size are applied only in the Normal
        ' state; after that the saved window state is restored.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(765, 320)
        End If
        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
        ' moveForm has to run after the size is set, because the frame widths are computed from
        ' ClientSize.
        Call moveForm()
        Call loadData()
        setupFlag = False
    End Sub
    Public Sub SaveFormPosition()
        ' Bounds are recorded only in the Normal state, so a minimized or maximized size never
        ' overwrites the restore position.
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Call SaveFormPosition()
        Call Me.Refresh()

    End Sub

    ''' <summary>
    ''' Builds the fuel, ignition and cut frames in the same way. Each text box and invert box
    ''' stores its input index in Tag, which the LostFocus handlers read back. Positions are set
    ''' later by moveForm.
    ''' </summary>
    Private Sub setupFrame()
        Dim i As Integer
        Dim ctrX As Integer
        Dim ctrY As Integer
        Dim totalHeight As Integer
        Dim totalWidth As Integer

        fuelFrame = New MyFrameBox
        Me.Controls.Add(fuelFrame)
        With fuelFrame
            .Text = "Digital Input Fuel Comp (%)"
        End With
        fuelEnable = New CheckBox
        fuelFrame.Controls.Add(fuelEnable)
        With fuelEnable
            .AutoSize = True
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf fuelEnable_CheckChanged
        End With
        'create comp text box arrays and labels
        For i = 0 To UBound(fuelText)
            'create text box
            fuelText(i) = New MyTextBox
            fuelFrame.Controls.Add(fuelText(i))
            With fuelText(i)
                .Tag = i
                .Width = 50
                ' Fuel compensation limits handed to MyTextBox: 50 to 200 percent.
                .myMinValue = 50.0!
                .myMaxValue = 200.0!
                .TextAlign = HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf fuelText_LostFocus
            End With
            'create text box label
            fuelLabel(i) = New Label
            fuelFrame.Controls.Add(fuelLabel(i))
            With fuelLabel(i)
                .AutoSize = True
                .Text = "DI #" & CStr(i + 1)
            End With
        Next i
        ' create invert check boxes
        For i = 0 To UBound(fuelInvertCheckBox)
            fuelInvertCheckBox(i) = New CheckBox
            fuelFrame.Controls.Add(fuelInvertCheckBox(i))
            With fuelInvertCheckBox(i)
                .Text = "Invert"
                .AutoSize = True
                .Tag = i
                AddHandler .CheckedChanged, AddressOf fuelInvertCheckBox_CheckChanged
            End With
        Next i
        'Create filter setup
        fuelFilter = New MyComboBox
        fuelFrame.Controls.Add(fuelFilter)
        With fuelFilter
            .Items.Clear()
            ' The filter lists come from frmGlobal.filterTypeArray, so a SelectedIndex is the same
            ' number that engineData stores as the filter.
            For i = 0 To UBound(frmGlobal.filterTypeArray)
                .Items.Add(frmGlobal.filterTypeArray(i))
            Next i
            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            AddHandler .SelectedIndexChanged, AddressOf fuelFilter_selectedIndexChanged
        End With
        fuelFilterLabel = New Label
        fuelFrame.Controls.Add(fuelFilterLabel)
        With fuelFilterLabel
            .AutoSize = True
            .Text = "Filter"
        End With

        ignFrame = New MyFrameBox
        Me.Controls.Add(ignFrame)
        With ignFrame
            .Text = "Digital Input Ignition Comp (Positive Degrees Advance Timing)"
        End With
        ignEnable = New CheckBox
        ignFrame.Controls.Add(ignEnable)
        With ignEnable
            .AutoSize = True
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf ignEnable_CheckChanged
        End With
        'create ign text box arrays and labels
        For i = 0 To UBound(ignText)
            'create text box
            ignText(i) = New MyTextBox
            ignFrame.Controls.Add(ignText(i))
            With ignText(i)
                .Tag = i
                .Width = 50
                ' Ignition compensation limits: -40 to +40 degrees.
                .myMinValue = -40.0!
                .myMaxValue = 40.0!
                .TextAlign = HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf ignText_LostFocus
            End With
            'create text box label
            ignlabel(i) = New Label
            ignFrame.Controls.Add(ignlabel(i))
            With ignlabel(i)
                .AutoSize = True
                .Text = "DI #" & CStr(i + 1)
            End With
        Next i
        ' create invert check boxes
        For i = 0 To UBound(ignInvertCheckBox)
            ignInvertCheckBox(i) = New CheckBox
            ignFrame.Controls.Add(ignInvertCheckBox(i))
            With ignInvertCheckBox(i)
                .Text = "Invert"
                .AutoSize = True
                .Tag = i
                AddHandler .CheckedChanged, AddressOf ignInvertCheckBox_CheckChanged
            End With
        Next i
        'Create filter setup
        ignFilter = New MyComboBox
        ignFrame.Controls.Add(ignFilter)
        With ignFilter
            .Items.Clear()
            For i = 0 To UBound(frmGlobal.filterTypeArray)
                .Items.Add(frmGlobal.filterTypeArray(i))
            Next i
            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            AddHandler .SelectedIndexChanged, AddressOf ignFilter_selectedIndexChanged
        End With
        ignFilterLabel = New Label
        ignFrame.Controls.Add(ignFilterLabel)
        With ignFilterLabel
            .AutoSize = True
            .Text = "Filter"
        End With

        ' The cut frame is built like the others; moveForm hides it, and the grid hides its status
        ' row.
        cutFrame = New MyFrameBox
        Me.Controls.Add(cutFrame)
        With cutFrame
            .Text = "Digital Input Ignition Cut (%)"
        End With
        cutEnable = New CheckBox
        cutFrame.Controls.Add(cutEnable)
        With cutEnable
            .AutoSize = True
            .Text = "Enable"
        End With
        'create cut text box arrays and labels
        For i = 0 To UBound(cutText)
            'create text box
            cutText(i) = New MyTextBox
            cutFrame.Controls.Add(cutText(i))
            With cutText(i)
                .Tag = i
                .Width = 50
                .myMinValue = 0.0!
                .myMaxValue = 100.0!
                .TextAlign = HorizontalAlignment.Center
            End With
            'create text box label
            cutlabel(i) = New Label
            cutFrame.Controls.Add(cutlabel(i))
            With cutlabel(i)
                .AutoSize = True
                .Text = "DI #" & CStr(i + 1)
            End With
        Next i
        ' create invert check boxes
        For i = 0 To UBound(cutInvertCheckBox)
            cutInvertCheckBox(i) = New CheckBox
            cutFrame.Controls.Add(cutInvertCheckBox(i))
            With cutInvertCheckBox(i)
                .Text = "Invert"
                .AutoSize = True
                .Tag = i
            End With
        Next i
        'Create filter setup
        cutFilter = New MyComboBox
        cutFrame.Controls.Add(cutFilter)
        With cutFilter
            .Items.Clear()
            For i = 0 To UBound(frmGlobal.filterTypeArray)
                .Items.Add(frmGlobal.filterTypeArray(i))
            Next i
            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
        End With
        cutFilterLabel = New Label
        cutFrame.Controls.Add(cutFilterLabel)
        With cutFilterLabel
            .AutoSize = True
            .Text = "Filter"
        End With

        ' The grid is disabled and its selection colours equal its normal colours, so it only
        ' displays data and shows no highlight.
        dataGrid = New simpleGrid()
        MyBase.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = 11
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False
        End With
        ' The height comes from the rows: 11 rows x 24 = 264, plus 4 gives 268.
        totalHeight = 0
        For ctrY = 0 To dataGrid.RowCount - 1
            dataGrid.Rows(ctrY).Height = 24
            totalHeight = totalHeight + dataGrid.Rows(ctrY).Height
        Next
        totalHeight = totalHeight + 4

        dataGrid.Columns(0).Width = 200
        dataGrid.Columns(1).Width = 75

        ' Each column adds one pixel for its gridline: 200 + 1 + 75 + 1 = 277 wide.
        totalWidth = 0
        For ctrX = 0 To dataGrid.ColumnCount - 1
            totalWidth = totalWidth + dataGrid.Columns(ctrX).Width + 1
        Next

        dataGrid.ClearSelection()
        dataGrid.Size = New System.Drawing.Point(totalWidth, totalHeight)
        For ctrX = 0 To dataGrid.ColumnCount - 1
            For ctrY = 0 To dataGrid.RowCount - 1
                dataGrid.Item(ctrX, ctrY).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                dataGrid.Item(ctrX, ctrY).Style.Format = "F0"
                dataGrid.Item(ctrX, ctrY).Style.BackColor = System.Drawing.Color.Blue
                dataGrid.Item(ctrX, ctrY).Style.ForeColor = System.Drawing.Color.White
                dataGrid.Item(ctrX, ctrY).Style.Font = New Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                dataGrid.Item(ctrX, ctrY).Style.SelectionBackColor = dataGrid.Item(ctrX, ctrY).Style.BackColor
                dataGrid.Item(ctrX, ctrY).Style.SelectionForeColor = dataGrid.Item(ctrX, ctrY).Style.ForeColor
            Next
        Next
        dataGrid(0, 0).Value = "Digital Input Fuel Comp"
        dataGrid(0, 1).Value = "Digital Input Ignition Comp"
        dataGrid(0, 2).Value = "Digital Input Ignition Cut"
        dataGrid.Rows(2).Visible = False 'cut not currently visible
        dataGrid(0, DATA_ROW_DI_1).Value = "Digital Input #1"
        dataGrid(0, DATA_ROW_DI_2).Value = "Digital Input #2"
        dataGrid(0, DATA_ROW_DI_3).Value = "Digital Input #3"
        dataGrid(0, DATA_ROW_DI_4).Value = "Digital Input #4"
        dataGrid(0, DATA_ROW_DI_5).Value = "Digital Input #5"
        dataGrid(0, DATA_ROW_DI_6).Value = "Digital Input #6"
        dataGrid(0, DATA_ROW_DI_7).Value = "Digital Input #7"

    End Sub
    ''' <summary>
    ''' Offline, every labelled row shows "--" and the unlabelled spacer row stays blank, because an
    ''' unset cell value compares equal to "" in VB. Online, an enabled compensation shows its
    ''' converted live value with one decimal, and a disabled one shows "Disabled".
    ''' </summary>
    Public Sub updateGrid()
        Dim i As Integer
        Dim tempValue As Single

        If frmGlobal.ecuOnline = False Then
            For i = 0 To dataGrid.RowCount - 1
                If dataGrid(0, i).Value = "" Then
                    dataGrid(1, i).Value = ""
                Else
                    dataGrid(1, i).Value = "--"
                End If
            Next i
        Else
            If frmGlobal.engineData.digitalInputFuelCompEnable > 0 Then
                ' Shows the live value from compFactors converted to percent, not the configured
                ' per-input table in engineData.
                tempValue = frmGlobal.EcuUnitsToPercent(frmGlobal.compFactors.digitalInputFuelComp)
                dataGrid(1, DATA_ROW_FUEL).Value = tempValue.ToString("F1") & " %"
            Else
                dataGrid(1, DATA_ROW_FUEL).Value = "Disabled"
            End If

            If frmGlobal.engineData.digitalInputIgnCompEnable > 0 Then
                tempValue = frmGlobal.EcuUnitsToAngle(frmGlobal.compFactors.digitalInputIgnComp)
                dataGrid(1, DATA_ROW_IGN).Value = tempValue.ToString("F1") & " " & frmGlobal.myDegChar
            Else
                dataGrid(1, DATA_ROW_IGN).Value = "Disabled"
            End If
            'cut not currently used
            'digital inputs
            For i = 0 To 6
                If frmGlobal.realTimeData.digitalInput(i) > 0 Then
                    dataGrid(1, DATA_ROW_DI_1 + i).Value = "On"
                    dataGrid(1, DATA_ROW_DI_1 + i).Style.BackColor = System.Drawing.Color.LimeGreen
                Else
                    dataGrid(1, DATA_ROW_DI_1 + i).Value = "Off"
                    dataGrid(1, DATA_ROW_DI_1 + i).Style.BackColor = System.Drawing.Color.Blue
                End If
            Next i
        End If
    End Sub
    ''' <summary>
    ''' DATA_ROW_DI_7 (value 10) serves here as the 10-pixel margin and spacing. At the default
    ''' client width of 765, each frame starts at x = 277 + 10 = 287 and is 765 - 277 - 30 = 458
    ''' wide.
    ''' </summary>
    Private Sub moveForm()
        'data grid
        dataGrid.Location = New System.Drawing.Point(DATA_ROW_DI_7, DATA_ROW_DI_7)
        'Digital input fuel comp
        fuelFrame.Location = New System.Drawing.Point(dataGrid.Right + DATA_ROW_DI_7, DATA_ROW_DI_7)
        fuelFrame.Width = Me.ClientSize.Width - dataGrid.Width - 30
        fuelFrame.Height = 140
        fuelEnable.Location = New System.Drawing.Point(DATA_ROW_DI_7, 20)
        fuelText(0).Location = New System.Drawing.Point(DATA_ROW_DI_7, fuelEnable.Bottom + DATA_ROW_DI_7)
        Dim i As Integer
        ' The boxes are chained left to right with 15-pixel gaps: their left edges are 10, 75, 140
        ' and so on up to 400, so the last one ends at 450, inside the 458-pixel frame.
        For i = 1 To UBound(fuelText)
            fuelText(i).Location = New System.Drawing.Point((fuelText(i - 1).Right) + 15, fuelText(0).Top)
        Next i
        For i = 0 To UBound(fuelLabel)
            ' Centres each label under its box at Left + 25 - labelWidth / 2. The "/" yields a
            ' Double, which is rounded to an Integer when the Point is built; the invert box goes
            ' 10 pixels below the label.
            fuelLabel(i).Location = New System.Drawing.Point(fuelText(i).Left + fuelText(i).Width / 2 - fuelLabel(i).Width / 2, fuelText(i).Bottom + DATA_ROW_DI_7)
            fuelInvertCheckBox(i).Location = New System.Drawing.Point(fuelText(i).Left, fuelLabel(i).Bottom + DATA_ROW_DI_7)
        Next i
        ' The filter combo is right-aligned in the frame's top row, 10 pixels from the edge and 2
        ' pixels above the Enable box, and its label sits 10 pixels to its left.
        fuelFilter.Location = New System.Drawing.Point(fuelFrame.Width - fuelFilter.Width - DATA_ROW_DI_7, fuelEnable.Top - 2)
        fuelFilterLabel.Location = New System.Drawing.Point(fuelFilter.Left - fuelFilterLabel.Width - DATA_ROW_DI_7, fuelEnable.Top)
        'Digital input ignition comp
        ignFrame.Location = New System.Drawing.Point(dataGrid.Right + DATA_ROW_DI_7, fuelFrame.Bottom + 15)
        ignFrame.Width = Me.ClientSize.Width - dataGrid.Width - 30
        ignFrame.Height = 140
        ignEnable.Location = New System.Drawing.Point(DATA_ROW_DI_7, 20)
        ignText(0).Location = New System.Drawing.Point(DATA_ROW_DI_7, ignEnable.Bottom + DATA_ROW_DI_7)
        For i = 1 To UBound(ignText)
            ignText(i).Location = New System.Drawing.Point((ignText(i - 1).Right) + 15, ignText(0).Top)
        Next i
        For i = 0 To UBound(ignlabel)
            ignlabel(i).Location = New System.Drawing.Point(ignText(i).Left + ignText(i).Width / 2 - ignlabel(i).Width / 2, ignText(i).Bottom + DATA_ROW_DI_7)
            ignInvertCheckBox(i).Location = New System.Drawing.Point(ignText(i).Left, ignlabel(i).Bottom + DATA_ROW_DI_7)
        Next i
        ignFilter.Location = New System.Drawing.Point(ignFrame.Width - ignFilter.Width - DATA_ROW_DI_7, ignEnable.Top - 2)
        ignFilterLabel.Location = New System.Drawing.Point(ignFilter.Left - ignFilterLabel.Width - DATA_ROW_DI_7, ignEnable.Top)
        'digital input ignition cut
        cutFrame.Visible = False
        cutFrame.Location = New System.Drawing.Point(dataGrid.Right + DATA_ROW_DI_7, ignFrame.Bottom + 15)
        cutFrame.Width = Me.ClientSize.Width - dataGrid.Width - 30
        cutFrame.Height = 140
        cutEnable.Location = New System.Drawing.Point(DATA_ROW_DI_7, 20)
        cutText(0).Location = New System.Drawing.Point(DATA_ROW_DI_7, cutEnable.Bottom + DATA_ROW_DI_7)
        For i = 1 To UBound(cutText)
            cutText(i).Location = New System.Drawing.Point((cutText(i - 1).Right) + 15, cutText(0).Top)
        Next i
        For i = 0 To UBound(cutlabel)
            cutlabel(i).Location = New System.Drawing.Point(ignText(i).Left + cutText(i).Width / 2 - cutlabel(i).Width / 2, cutText(i).Bottom + DATA_ROW_DI_7)
            cutInvertCheckBox(i).Location = New System.Drawing.Point(cutText(i).Left, cutlabel(i).Bottom + DATA_ROW_DI_7)
        Next i
        cutFilter.Location = New System.Drawing.Point(cutFrame.Width - cutFilter.Width - DATA_ROW_DI_7, cutEnable.Top - 2)
        cutFilterLabel.Location = New System.Drawing.Point(cutFilter.Left - cutFilterLabel.Width - DATA_ROW_DI_7, cutEnable.Top)
    End Sub
    ''' <summary>
    ''' Copies engineData into the controls. An enable value &gt; 0 checks its box, each invert flag
    ''' is a bitmask with bit i for input i+1, and compensation values are converted from ECU units
    ''' to percent or degrees.
    ''' </summary>
    Private Sub loadData()
        Dim tempInvert As Byte
        Dim i As Integer

        'Digital input fuel comp
        If frmGlobal.engineData.digitalInputFuelCompEnable > 0 Then
            fuelEnable.Checked = True
        Else
            fuelEnable.Checked = False
        End If
        ' The stored filter number is used directly as the list index; a value outside the list
        ' range raises ArgumentOutOfRangeException.
        fuelFilter.SelectedIndex = frmGlobal.engineData.digitalInputFuelCompFilter
        For i = 0 To UBound(fuelInvertCheckBox)
            ' 2 ^ i is a Double, and CByte turns it into the masks 1, 2, 4, up to 64 for i = 0 to
            ' 6. For example, a stored flag of 5 (binary 101) checks the boxes for inputs 1 and 3.
            tempInvert = CByte(2 ^ i)
            If (frmGlobal.engineData.digitalInputFuelCompInvertFlag And tempInvert) <> 0 Then
                fuelInvertCheckBox(i).Checked = True
            Else
                fuelInvertCheckBox(i).Checked = False
            End If
        Next i
        For i = 0 To UBound(fuelText)
            fuelText(i).Text = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.digitalInputFuelComp(i)).ToString("F1")
        Next i
        'Digital input ignition comp
        If frmGlobal.engineData.digitalInputIgnCompEnable > 0 Then
            ignEnable.Checked = True
        Else
            ignEnable.Checked = False
        End If
        ignFilter.SelectedIndex = frmGlobal.engineData.digitalInputIgnCompFilter

        For i = 0 To UBound(ignInvertCheckBox)
            tempInvert = CByte(2 ^ i)
            If (frmGlobal.engineData.digitalInputIgnCompInvertFlag And tempInvert) <> 0 Then
                ignInvertCheckBox(i).Checked = True
            Else
                ignInvertCheckBox(i).Checked = False
            End If
        Next i
        For i = 0 To UBound(ignText)
            ignText(i).Text = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.digitalInputIgnComp(i)).ToString("F1")
        Next i
        'Digital input ignition cut
        If frmGlobal.engineData.digitalInputIgnCutEnable > 0 Then
            cutEnable.Checked = True
        Else
            cutEnable.Checked = False
        End If
        cutFilter.SelectedIndex = frmGlobal.engineData.digitalInputIgnCutFilter

        For i = 0 To UBound(cutInvertCheckBox)
            tempInvert = CByte(2 ^ i)
            If (frmGlobal.engineData.digitalInputIgnCutInvertFlag And tempInvert) <> 0 Then
                cutInvertCheckBox(i).Checked = True
            Else
                cutInvertCheckBox(i).Checked = False
            End If
        Next i
        For i = 0 To UBound(cutText)
            ' Cut values are shown as stored, with no unit conversion and no decimals.
            cutText(i).Text = frmGlobal.engineData.digitalInputIgnCut(i).ToString("F0")
        Next i

    End Sub
    ''' <summary>
    ''' Rebuilds the whole mask from all seven boxes instead of changing only the sender's bit, so
    ''' the mask always matches the screen. For example, boxes 2 and 7 checked give 2 + 64 = 66; the
    ''' largest mask, 127, fits in a Byte. The mask is sent only if it differs from the stored one.
    ''' </summary>
    Private Sub fuelInvertCheckBox_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim value As Byte
        Dim temp As Byte
        Dim i As Integer

        temp = 0
        If setupFlag = False Then
            For i = 0 To UBound(fuelInvertCheckBox)
                value = CByte(2 ^ i)
                If fuelInvertCheckBox(i).Checked = True Then
                    temp = CByte(temp + value)
                End If
            Next i
            If frmGlobal.engineData.digitalInputFuelCompInvertFlag <> temp Then
                frmGlobal.engineData.digitalInputFuelCompInvertFlag = temp
                Call frmEthernet.WriteDigitalInputComp()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same mask rebuild as the fuel handler, applied to the ignition invert flag.
    ''' </summary>
    Private Sub ignInvertCheckBox_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim value As Byte
        Dim temp As Byte
        Dim i As Integer

        temp = 0
        If setupFlag = False Then
            For i = 0 To UBound(ignInvertCheckBox)
                value = CByte(2 ^ i)
                If ignInvertCheckBox(i).Checked = True Then
                    temp = CByte(temp + value)
                End If
            Next i
            If frmGlobal.engineData.digitalInputIgnCompInvertFlag <> temp Then
                frmGlobal.engineData.digitalInputIgnCompInvertFlag = temp
                Call frmEthernet.WriteDigitalInputComp()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores and sends the new filter index only when it differs from the stored value, so
    ''' reselecting the current entry sends nothing.
    ''' </summary>
    Private Sub fuelFilter_selectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If fuelFilter.SelectedIndex <> frmGlobal.engineData.digitalInputFuelCompFilter Then
                frmGlobal.engineData.digitalInputFuelCompFilter = CByte(fuelFilter.SelectedIndex)
                Call frmEthernet.WriteDigitalInputComp()
            End If
        End If
    End Sub
    Private Sub ignFilter_selectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If ignFilter.SelectedIndex <> frmGlobal.engineData.digitalInputIgnCompFilter Then
                frmGlobal.engineData.digitalInputIgnCompFilter = CByte(ignFilter.SelectedIndex)
                Call frmEthernet.WriteDigitalInputComp()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores 1 or 0 and always sends, then calls updateGrid so the status cell switches between
    ''' the live value and "Disabled" at once.
    ''' </summary>
    Private Sub fuelEnable_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            Debug.Print("fuelEnable " & fuelEnable.Checked & " " & frmGlobal.engineData.digitalInputFuelCompEnable)
            If fuelEnable.Checked = True Then
                frmGlobal.engineData.digitalInputFuelCompEnable = 1
            Else
                frmGlobal.engineData.digitalInputFuelCompEnable = 0
            End If
            Call frmEthernet.WriteDigitalInputComp()
            updateGrid()
        End If
    End Sub
    Private Sub ignEnable_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If ignEnable.Checked = True Then
                frmGlobal.engineData.digitalInputIgnCompEnable = 1
            Else
                frmGlobal.engineData.digitalInputIgnCompEnable = 0
            End If
            Call frmEthernet.WriteDigitalInputComp()
            updateGrid()
        End If
    End Sub

    ''' <summary>
    ''' The sender's Tag selects the input. The typed percent is converted with
    ''' frmGlobal.PercentToEcuUnits and is stored and sent only when the Short result differs from
    ''' the stored one. loadData then rewrites every control from engineData, so the box shows the
    ''' value converted back from ECU units with one decimal.
    ''' </summary>
    Private Sub fuelText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim tempEcuUnit As Short
        Dim tempPercent As Single

        index = CInt(CType(sender, MyTextBox).Tag)
        If Not setupFlag Then
            tempPercent = fuelText(index).myValue
            tempEcuUnit = frmGlobal.PercentToEcuUnits(tempPercent)
            If frmGlobal.engineData.digitalInputFuelComp(index) <> tempEcuUnit Then
                frmGlobal.engineData.digitalInputFuelComp(index) = tempEcuUnit
                Call frmEthernet.WriteDigitalInputComp()
            End If
            ' Runs with setupFlag False, but the values it assigns equal those just stored, so the
            ' handlers that compare against engineData find nothing new to send.
            Call loadData()
        End If
    End Sub
    ''' <summary>
    ''' Same flow as fuelText_LostFocus, converting the degrees with frmGlobal.AngleToEcuUnits and
    ''' storing the result in digitalInputIgnComp.
    ''' </summary>
    Private Sub ignText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim tempEcuUnit As Short
        Dim tempAngle As Single

        index = CInt(CType(sender, MyTextBox).Tag)
        If Not setupFlag Then
            tempAngle = ignText(index).myValue
            tempEcuUnit = frmGlobal.AngleToEcuUnits(tempAngle)
            If frmGlobal.engineData.digitalInputIgnComp(index) <> tempEcuUnit Then
                frmGlobal.engineData.digitalInputIgnComp(index) = tempEcuUnit
                Call frmEthernet.WriteDigitalInputComp()
            End If
            Call loadData()
        End If
    End Sub
End Class
