' Edits and monitors one H-bridge channel, chosen by the constructor index, whose settings live in
' engineData.hbridge(myIndex) and whose live readings come from realTimeData. Load builds every
' control through setupForm. SetupWindow then restores the saved geometry, fills the controls
' through setupFrame and loadData, and lays them out with moveForm. Each edit handler converts
' display units to ECU units, stores a changed value, calls WriteHbridge and reloads through
' loadData. The shared setupFlag is True while controls are filled in code, so handlers ignore
' those programmatic changes and layout and tab drawing are skipped. updateValues is public so it
' can be called from outside the form to refresh the live grid column.
Option Explicit On
Public Class frmHbridge
    ''' <summary>
    ''' Index into saveWindow for this form's saved geometry and open state. updateForm sets it to
    ''' 91 through 94; for any other index it stays at its default of 0.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' Starts True so Resize events fired before Load has created the controls skip moveForm, which
    ''' would otherwise touch controls that do not exist yet.
    ''' </summary>
    Dim setupFlag As Boolean = True
    ''' <summary>
    ''' Channel number, 0 to 3. It indexes engineData.hbridge and the realTimeData hbridge arrays,
    ''' and picks digital outputs myIndex*2 and myIndex*2+1.
    ''' </summary>
    Dim myIndex As Byte

    ''' <summary>
    ''' Read-only two-column grid: column 0 holds captions and column 1 holds live values, one row
    ''' per DATA_ROW_* constant.
    ''' </summary>
    Dim dataGrid As simpleGrid
    Const DATA_ROW_STATE As Integer = 0
    Const DATA_ROW_X As Integer = 1
    Const DATA_ROW_Y As Integer = 2
    Const DATA_ROW_MAG As Integer = 3
    Const DATA_ROW_DIR As Integer = 4

    Dim myEnable As CheckBox
    Dim myInvert As CheckBox


    ''' <summary>
    ''' myframe(0) holds Direction A fields (mylabel/mytext 0-3) and myframe(1) holds Direction B
    ''' fields (4-7).
    ''' </summary>
    Dim myframe(1) As MyFrameBox
    Dim mylabel(7) As Label
    Dim mytext(7) As MyTextBox

    ''' <summary>
    ''' Indices into mylabel and mytext. They are also the Tag values, which is how mytext_LostFocus
    ''' tells which field lost focus. Indices 0-3 are the forward (Direction A) fields and 4-7 are
    ''' the backward (B) fields.
    ''' </summary>
    Const FOR_HOLD As Integer = 0
    Const FOR_HOLD_TO_PEAK_TIME As Integer = 1
    Const FOR_PEAK As Integer = 2
    Const FOR_PEAK_TIME As Integer = 3
    Const BACK_HOLD As Integer = 4
    Const BACK_HOLD_TO_PEAK_TIME As Integer = 5
    Const BACK_PEAK As Integer = 6
    Const BACK_PEAK_TIME As Integer = 7

    ''' <summary>
    ''' xFrame holds the axis setup. xLabel 0-1 caption the x and y rows and xLabel 2-5 head the
    ''' Type, Logic, Value and DeadBand columns.
    ''' </summary>
    Dim xFrame As MyFrameBox
    Dim xLabel(5) As Label
    Dim xCombo(3) As MyComboBox
    Dim xText(3) As MyTextBox

    ''' <summary>
    ''' Indices into xCombo, also stored as each combo's Tag; x entries are even and y entries are
    ''' odd.
    ''' </summary>
    Const X_TYPE As Integer = 0
    Const X_LOGIC As Integer = 1
    Const Y_TYPE As Integer = 2
    Const Y_LOGIC As Integer = 3

    ''' <summary>
    ''' Indices into xText, also used as Tags; a value and its deadband share the format of their
    ''' axis type.
    ''' </summary>
    Const X_VALUE As Integer = 0
    Const X_DEADBAND As Integer = 1
    Const Y_VALUE As Integer = 2
    Const Y_DEADBAND As Integer = 3

    ''' <summary>
    ''' Codes reported in realTimeData.hbridgeState, which updateValues turns into the text in the
    ''' State row.
    ''' </summary>
    Const HBRIDGE_STATE_START As Integer = 0
    Const HBRIDGE_STATE_FORWARD_HOLD As Integer = 1
    Const HBRIDGE_STATE_FORWARD_RAMP_TO_PEAK As Integer = 2
    Const HBRIDGE_STATE_FORWARD_PEAK As Integer = 3
    Const HBRIDGE_STATE_BACKWARD_HOLD As Integer = 4
    Const HBRIDGE_STATE_BACKWARD_RAMP_TO_PEAK As Integer = 5
    Const HBRIDGE_STATE_BACKWARD_PEAK As Integer = 6
    Const HBRIDGE_STATE_UNKNOWN As Integer = 7

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on hbridgeTab_DrawItem follows whichever instance
    ''' is assigned; setupForm assigns a new one, and the handler moves to it.
    ''' </summary>
    Dim WithEvents hbridgeTabControl As New TabControl
    Dim openLoopTab As TabPage
    Dim closedLoopTab As TabPage


    ''' <summary>
    ''' updateForm runs here, before Load, so windowNumber is known by the time SetupWindow reads
    ''' saveWindow.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)
        InitializeComponent()
        myIndex = typeFlag
        updateForm()
    End Sub
    ''' <summary>
    ''' Maps the channel to its window number and title. For example, index 2 gives window 93 and
    ''' outputs #5/#6, which match outputs 4 and 5 counted from zero in setupDigitalOutputs.
    ''' </summary>
    Public Sub updateForm()
        Select Case myIndex
            Case 0
                windowNumber = 91
                Me.Text = "H-Bridge #1/2: (Magnitude-Digital Output #1, Direction-Digital Output #2)"
            Case 1
                windowNumber = 92
                Me.Text = "H-Bridge #3/4: (Magnitude-Digital Output #3, Direction-Digital Output #4)"
            Case 2
                windowNumber = 93
                Me.Text = "H-Bridge #5/6: (Magnitude-Digital Output #5, Direction-Digital Output #6)"
            Case 3
                windowNumber = 94
                Me.Text = "H-Bridge #7/8: (Magnitude-Digital Output #7, Direction-Digital Output #8)"
            ' An unknown index changes only the title; windowNumber keeps its previous value.
            Case Else
                Debug.Print("----- Unknown H-Bridge grid -----")
                Me.Text = "Unknown H-Bdidge Grid"
        End Select
    End Sub
    ''' <summary>
    ''' Fills column 1 in one of three ways. When the ECU is offline, every row shows "--". When it
    ''' is online but the bridge is disabled, the State row shows "Disabled" and the rest show
    ''' dashes. When it is online and enabled, the rows show live values.
    ''' </summary>
    Public Sub updateValues()
        Dim i As Integer
        Dim last As Integer

        If ecuOnline Then
            If engineData.hbridge(myIndex).enable > 0 Then
                ' A state code outside 0-7 matches no case, so the State cell keeps whatever text
                ' it had before.
                Select Case realTimeData.hbridgeState(myIndex)
                    Case HBRIDGE_STATE_UNKNOWN
                        dataGrid.Item(1, DATA_ROW_STATE).Value = "Unknown"
                    Case HBRIDGE_STATE_START
                        dataGrid.Item(1, DATA_ROW_STATE).Value = "Start"
                    Case HBRIDGE_STATE_FORWARD_PEAK
                        dataGrid.Item(1, DATA_ROW_STATE).Value = "Direction A Peak"
                    Case HBRIDGE_STATE_FORWARD_HOLD
                        dataGrid.Item(1, DATA_ROW_STATE).Value = "Direction A Hold"
                    Case HBRIDGE_STATE_FORWARD_RAMP_TO_PEAK
                        dataGrid.Item(1, DATA_ROW_STATE).Value = "Direction A Ramp"
                    Case HBRIDGE_STATE_BACKWARD_PEAK
                        dataGrid.Item(1, DATA_ROW_STATE).Value = "Direction B Peak"
                    Case HBRIDGE_STATE_BACKWARD_HOLD
                        dataGrid.Item(1, DATA_ROW_STATE).Value = "Direction B Hold"
                    Case HBRIDGE_STATE_BACKWARD_RAMP_TO_PEAK
                        dataGrid.Item(1, DATA_ROW_STATE).Value = "Direction B Ramp"
                End Select
                ' The X and Y rows show the live sensor reading selected by each axis type; their
                ' captions are set separately in loadData.
                dataGrid.Item(1, DATA_ROW_X).Value = pickValueWithUnits(engineData.hbridge(myIndex).xType)
                dataGrid.Item(1, DATA_ROW_Y).Value = pickValueWithUnits(engineData.hbridge(myIndex).yType)
                ' The magnitude is assigned as a raw value. If it is numeric, the "F0" cell format
                ' from setupForm rounds it for display, so 37.6 shows as 38.
                dataGrid.Item(1, DATA_ROW_MAG).Value = realTimeData.hbridgeMag(myIndex)
                ' Any positive direction value reads as High; zero or negative reads as Low.
                If realTimeData.hbridgeDir(myIndex) > 0.0F Then
                    dataGrid.Item(1, DATA_ROW_DIR).Value = "High"
                Else
                    dataGrid.Item(1, DATA_ROW_DIR).Value = "Low"
                End If
            Else
                dataGrid.Item(1, DATA_ROW_STATE).Value = "Disabled"
                dataGrid.Item(1, DATA_ROW_X).Value = "--"
                dataGrid.Item(1, DATA_ROW_Y).Value = "--"
                dataGrid.Item(1, DATA_ROW_MAG).Value = "--"
                dataGrid.Item(1, DATA_ROW_DIR).Value = "--"

            End If
        Else
            ' Clears every row, including the State row, when the ECU is offline.
            last = dataGrid.RowCount - 1
            For i = 0 To last
                dataGrid.Item(1, i).Value = "--"
            Next
        End If
    End Sub
    ''' <summary>
    ''' Records this form in the global windowWithFocus using the same 91-94 mapping as updateForm.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Select Case myIndex
            Case 0
                windowWithFocus = 91
            Case 1
                windowWithFocus = 92
            Case 2
                windowWithFocus = 93
            Case 3
                windowWithFocus = 94
            Case Else
                MsgBox("unknown Case")
        End Select
    End Sub

    ''' <summary>
    ''' Resets windowWithFocus to 0, so a deactivated form no longer claims focus.
    ''' </summary>
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a user-initiated close clears the saved open flag; other close reasons leave it as it
    ''' was. The window state is saved either way.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so
        ' this instance and its controls survive and can be shown again through SetupWindow.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Restores position only in the Normal state, and sets a fixed 760x295 client size rather than
    ''' the saved width and height. Making the form visible raises Load the first time, which
    ''' creates the controls that setupFrame needs.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(760, 295)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        '
        ' load the data
        '
        setupFlag = True
        ' setupFrame ends inside loadData, which already sets setupFlag back to False. moveForm
        ' must come after the flag is cleared, because it does nothing while the flag is True.
        setupFrame()
        setupEnables()
        setupFlag = False
        moveForm()
    End Sub
    ''' <summary>
    ''' Saves bounds only in the Normal state, so the bounds of a minimized or maximized window
    ''' never overwrite the saved position.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub
    ''' <summary>
    ''' Builds all controls once, with setupFlag held True so handlers attached during construction
    ''' ignore the resulting events.
    ''' </summary>
    Private Sub frmSpeedLimit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        setupForm()
        setupFlag = False
    End Sub
    ''' <summary>
    ''' The State, Magnitude and Direction captions are fixed here. The X and Y captions depend on
    ''' the axis types, so loadData sets them.
    ''' </summary>
    Sub setupFrame()
        dataGrid.Item(0, DATA_ROW_STATE).Value = "State"
        dataGrid.Item(0, DATA_ROW_MAG).Value = "Magnitude"
        dataGrid.Item(0, DATA_ROW_DIR).Value = "Direction"

        loadData()
    End Sub
    ''' <summary>
    ''' Lays out every control relative to its neighbours. The tab control takes the remaining
    ''' width: client width minus grid width minus 30 (left margin, gap and right margin). For
    ''' example, 760 - 252 - 30 gives 478.
    ''' </summary>
    Private Sub moveForm()
        Dim i As Integer

        If Not setupFlag Then

            myEnable.Location = New System.Drawing.Point(10, 10)
            myInvert.Location = New System.Drawing.Point(150, 10)

            dataGrid.Location = New Point(10, myEnable.Bottom + 7)

            hbridgeTabControl.Location = New Point(dataGrid.Right + 10, 10)
            hbridgeTabControl.Height = Me.ClientSize.Height - 20
            hbridgeTabControl.Width = Me.ClientSize.Width - dataGrid.Width - 30

            ' These locations are relative to the tab page, with frame B placed 10 px to the right
            ' of frame A.
            myframe(0).Location = New Point(10, 10)
            myframe(1).Location = New Point((myframe(0).Right + 10), myframe(0).Top)

            ' Labels stack 10 px apart. Each text box sits at x=130, raised by
            ' LabelToTextBoxOffset so its text lines up with the label.
            mylabel(0).Location = New Point(10, 20)
            mytext(0).Location = New Point(130, mylabel(0).Top - frmGlobal.LabelToTextBoxOffset)
            For i = 1 To 3
                mylabel(i).Location = New Point(10, (mylabel(i - 1).Bottom + 10))
                mytext(i).Location = New Point(130, mylabel(i).Top - frmGlobal.LabelToTextBoxOffset)
            Next

            mylabel(4).Location = New Point(10, 20)
            mytext(4).Location = New Point(130, mylabel(0).Top - frmGlobal.LabelToTextBoxOffset)
            For i = 5 To 7
                mylabel(i).Location = New Point(10, (mylabel(i - 1).Bottom + 10))
                mytext(i).Location = New Point(130, mylabel(i).Top - frmGlobal.LabelToTextBoxOffset)
            Next


            ' The axis frame sits under the direction frames. Row captions go at y=30 and 20 px
            ' below that, and the combos and text boxes run to their right.
            xFrame.Location = New Point(myframe(0).Left, (myframe(0).Bottom + 10))
            xLabel(0).Location = New Point(10, 30)
            xLabel(1).Location = New Point(10, xLabel(0).Bottom + 20)

            ' x and y combos are placed in matching columns: Type combos first, then Logic combos
            ' to their right.
            xCombo(0).Location = New Point(xLabel(0).Right + 10, xLabel(0).Top - frmGlobal.LabelToTextBoxOffset)
            xCombo(2).Location = New Point(xLabel(1).Right + 10, xLabel(1).Top - frmGlobal.LabelToTextBoxOffset)
            xCombo(1).Location = New Point(xCombo(0).Right + 10, xLabel(0).Top - frmGlobal.LabelToTextBoxOffset)
            xCombo(3).Location = New Point(xCombo(2).Right + 10, xLabel(1).Top - frmGlobal.LabelToTextBoxOffset)

            xText(0).Location = New Point(xCombo(1).Right + 10, xCombo(0).Top)
            xText(2).Location = New Point(xCombo(3).Right + 10, xCombo(2).Top)

            xText(1).Location = New Point(xText(0).Right + 10, xText(0).Top)
            xText(3).Location = New Point(xText(2).Right + 10, xText(2).Top)

            ' Column headers are centred over their controls. For a 100 px combo and a 30 px
            ' header, the offset is (100 - 20 - 30) / 2 = 25.
            xLabel(2).Location = New Point(xCombo(0).Left + ((xCombo(0).Width - 20 - xLabel(2).Width) / 2), 10)
            xLabel(3).Location = New Point(xCombo(1).Left + ((xCombo(1).Width - 20 - xLabel(3).Width) / 2), 10)
            xLabel(4).Location = New Point(xText(0).Left + ((xText(0).Width - xLabel(4).Width) / 2), 10)
            xLabel(5).Location = New Point(xText(1).Left + ((xText(0).Width - xLabel(5).Width) / 2), 10)
        End If
    End Sub
    ''' <summary>
    ''' Creates every control, wires the handlers, fills the combo lists and sets the field ranges.
    ''' It is called only from Load.
    ''' </summary>
    Private Sub setupForm()
        Dim i As Integer
        Dim j As Integer

#Region "setup-misc"
        myEnable = New CheckBox
        Me.Controls.Add(myEnable)
        With myEnable
            .Text = "Enable"
            ' The handlers are attached now but ignore events until setupFlag is cleared, so the
            ' Checked values set later in loadData are not written back.
            AddHandler .CheckedChanged, AddressOf myEnableCheckChanged
        End With
        myInvert = New CheckBox
        Me.Controls.Add(myInvert)
        With myInvert
            .Text = "Invert Direction"
            AddHandler .CheckedChanged, AddressOf myInvertCheckChanged
        End With

#End Region
#Region "  setup-datagrid"

        Dim totalHeight As Integer = 0
        Dim totalWidth As Integer = 0


        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            ' Five rows, one per DATA_ROW_* constant. The grid is disabled so it cannot be edited,
            ' and selection colours equal the normal colours so any selection stays invisible.
            .RowCount = 5
            .ColumnCount = 2   ' label & display column
            .RowHeadersVisible() = False
            .ColumnHeadersVisible() = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False


            ' The grid is sized to fit without scrolling. Height is 5 × 24 + 4 = 124 and width is
            ' (100 + 1) + (150 + 1) = 252.
            totalHeight = 0
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                totalHeight = totalHeight + .Rows(i).Height
            Next

            totalHeight = totalHeight + 4

            .Columns(0).Width = 100
            .Columns(1).Width = 150


            totalWidth = 0
            For j = 0 To .ColumnCount - 1
                totalWidth = totalWidth + .Columns(j).Width + 1
            Next

            .ClearSelection()
            .Size = New Point(totalWidth, totalHeight)

            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    ' Applied to every cell in both columns, so the numeric magnitude value picks
                    ' up the "F0" format.
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.BackColor = Color.Blue
                    .Item(i, j).Style.ForeColor = Color.White
                    .Item(i, j).Style.Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize10), FontStyle.Regular)
                    .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
                    .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor
                Next
            Next
        End With
#End Region

        ' This replaces the instance from the field initializer; because the field is WithEvents,
        ' the DrawItem handler attaches to this new instance.
        hbridgeTabControl = New TabControl
        Me.Controls.Add(hbridgeTabControl)
        With hbridgeTabControl
            .Appearance = TabAppearance.Normal
            ' With OwnerDrawFixed, tab captions appear only as drawn by hbridgeTab_DrawItem.
            .DrawMode = TabDrawMode.OwnerDrawFixed
            .SizeMode = TabSizeMode.Fixed
            .ItemSize = New Size(100, 20)
        End With

#Region "setup-open-loop-tab"
        openLoopTab = New TabPage

        hbridgeTabControl.Controls.Add(openLoopTab)
        openLoopTab.Text = "Open Loop"

        For i = 0 To UBound(myframe)
            myframe(i) = New MyFrameBox
            openLoopTab.Controls.Add(myframe(i))
            myframe(i).Width = 220
            myframe(i).Height = 115
        Next
        myframe(0).Text = "Direction A"
        myframe(1).Text = "Direction B"

        For i = 0 To UBound(mytext)
            mytext(i) = New MyTextBox
            With mytext(i)
                .Width = 80
                .Tag = i
                .TextAlign = HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf mytext_LostFocus
            End With
        Next

        For i = 0 To UBound(mylabel)
            mylabel(i) = New Label
            With mylabel(i)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            End With
            ' Indices 0-3 go into the Direction A frame and 4-7 into the Direction B frame,
            ' matching the constant layout.
            If i < 4 Then
                myframe(0).Controls.Add(mylabel(i))
                myframe(0).Controls.Add(mytext(i))
            Else
                myframe(1).Controls.Add(mylabel(i))
                myframe(1).Controls.Add(mytext(i))
            End If
        Next


        mylabel(0).Text = "Hold Percent (%)"
        mylabel(1).Text = "Hold to Peak Time (s)"
        mylabel(2).Text = "Peak Percent (%)"
        mylabel(3).Text = "Peak Time (s)"
        mylabel(4).Text = "Hold Percent (%)"
        mylabel(5).Text = "Hold to Peak Time (s)"
        mylabel(6).Text = "Peak Percent (%)"
        mylabel(7).Text = "Peak Time (s)"


        xFrame = New MyFrameBox

        openLoopTab.Controls.Add(xFrame)
        With xFrame
            .Width = 450
            .Height = 100

        End With
        For i = 0 To UBound(xLabel)
            xLabel(i) = New Label

            xFrame.Controls.Add(xLabel(i))


            With xLabel(i)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            End With
        Next
        xLabel(0).Text = "x Axis"
        xLabel(1).Text = "y Axis"
        xLabel(2).Text = "Type"
        xLabel(3).Text = "Logic"
        xLabel(4).Text = "Value"
        xLabel(5).Text = "DeadBand"


        ' Tag = i matches X_TYPE..Y_LOGIC, so one SelectedIndexChanged handler serves all four
        ' combos.
        For i = 0 To UBound(xCombo)
            xCombo(i) = New MyComboBox

            xFrame.Controls.Add(xCombo(i))

            With xCombo(i)
                .Items.Clear()
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Width = 100
                .Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
                .Tag = i
                AddHandler .SelectedIndexChanged, AddressOf xComboSelectedIndexChanged
            End With
        Next

        For i = 0 To UBound(xText)
            xText(i) = New MyTextBox

            xFrame.Controls.Add(xText(i))

            With xText(i)
                .Width = 70
                .Tag = i
                .TextAlign = HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf xtext_LostFocus
            End With
        Next

        ' Combo positions double as stored codes: loadData sets SelectedIndex straight from the
        ' type or logic code, and the handler stores SelectedIndex back. The array order must
        ' therefore follow the code values.
        For i = 0 To UBound(hbridgeTypeArray)
            xCombo(0).Items.Add(hbridgeTypeArray(i))    ' x
            xCombo(2).Items.Add(hbridgeTypeArray(i))    ' y
        Next
        For i = 0 To UBound(hbridgeLogicArray)
            xCombo(1).Items.Add(hbridgeLogicArray(i))    ' x
            xCombo(3).Items.Add(hbridgeLogicArray(i))    ' y
        Next
#End Region
        ' setupText sets the ranges and formats; setupEnables then greys out the editing controls
        ' if the bridge is disabled.
        Call setupText()

        setupEnables()
    End Sub
    ''' <summary>
    ''' A value and its deadband share the format of their axis type; for example, a MAP axis
    ''' formats both with "F2".
    ''' </summary>
    Private Sub fixFormat()
        Dim hbridgeIndex As Byte = myIndex
        Dim format1 As String = pickFormat(engineData.hbridge(hbridgeIndex).xType)
        Dim format2 As String = pickFormat(engineData.hbridge(hbridgeIndex).yType)

        xText(X_VALUE).myFormat = format1
        xText(Y_VALUE).myFormat = format2

        xText(X_DEADBAND).myFormat = format1
        xText(Y_DEADBAND).myFormat = format2
    End Sub
    ''' <summary>
    ''' Copies the stored settings into the controls while setupFlag is True, so the SelectedIndex
    ''' and Checked changes made here fire no writes. It runs again after every committed edit, so
    ''' the text is re-derived from the stored ECU units and shows any rounding.
    ''' </summary>
    Private Sub loadData()
        Dim hbridgeIndex As Integer

#Region "load-datagrid"
        setupFlag = True
        Call fixFormat()


        Debug.Print("hbridge #" & myIndex & " loadData")
        dataGrid.Item(0, DATA_ROW_X).Value = pickLabel(engineData.hbridge(myIndex).xType)
        dataGrid.Item(0, DATA_ROW_Y).Value = pickLabel(engineData.hbridge(myIndex).yType)

        ' Percent fields display with one decimal and time fields with two, matching the formats
        ' set in setupText.
        mytext(2).Text = frmGlobal.EcuUnitsToPwm(engineData.hbridge(myIndex).forwardPeakValue).ToString("F1")
        mytext(6).Text = frmGlobal.EcuUnitsToPwm(engineData.hbridge(myIndex).backwardPeakValue).ToString("F1")

        mytext(0).Text = frmGlobal.EcuUnitsToPwm(engineData.hbridge(myIndex).forwardHoldValue).ToString("F1")
        mytext(4).Text = frmGlobal.EcuUnitsToPwm(engineData.hbridge(myIndex).backwardHoldValue).ToString("F1")

        mytext(1).Text = frmGlobal.EcuUnitsToTime(engineData.hbridge(myIndex).forwardHoldToPeakTime).ToString("F2")
        mytext(5).Text = frmGlobal.EcuUnitsToTime(engineData.hbridge(myIndex).backwardHoldToPeakTime).ToString("F2")

        mytext(3).Text = frmGlobal.EcuUnitsToTime(engineData.hbridge(myIndex).forwardPeakTIme).ToString("F2")
        mytext(7).Text = frmGlobal.EcuUnitsToTime(engineData.hbridge(myIndex).backwardPeakTime).ToString("F2")

        hbridgeIndex = myIndex
        ' A stored code past the end of the list selects entry 0, since an out-of-range
        ' SelectedIndex would throw. The stored code itself is not changed, because setupFlag
        ' blocks the write-back.
        If engineData.hbridge(hbridgeIndex).xType <= UBound(hbridgeTypeArray) Then
            xCombo(X_TYPE).SelectedIndex = engineData.hbridge(hbridgeIndex).xType
        Else
            xCombo(X_TYPE).SelectedIndex = 0
        End If

        If engineData.hbridge(hbridgeIndex).yType <= UBound(hbridgeTypeArray) Then
            xCombo(Y_TYPE).SelectedIndex = engineData.hbridge(hbridgeIndex).yType
        Else
            xCombo(Y_TYPE).SelectedIndex = 0
        End If

        If engineData.hbridge(hbridgeIndex).xlogic <= UBound(hbridgeLogicArray) Then
            xCombo(X_LOGIC).SelectedIndex = engineData.hbridge(hbridgeIndex).xlogic
        Else
            xCombo(X_LOGIC).SelectedIndex = 0
        End If
        If engineData.hbridge(hbridgeIndex).ylogic <= UBound(hbridgeLogicArray) Then
            xCombo(Y_LOGIC).SelectedIndex = engineData.hbridge(hbridgeIndex).ylogic
        Else
            xCombo(Y_LOGIC).SelectedIndex = 0
        End If

        ' Values and deadbands are converted back to display units according to their axis type;
        ' for example, a TPS axis goes through EcuUnitsToPercent.
        Dim format1 As String = pickFormat(engineData.hbridge(hbridgeIndex).xType)
        Dim format2 As String = pickFormat(engineData.hbridge(hbridgeIndex).yType)

        xText(X_VALUE).Text = ecuUnitsToHbridge(engineData.hbridge(hbridgeIndex).xType, engineData.hbridge(hbridgeIndex).xValue).ToString(format1)
        xText(Y_VALUE).Text = ecuUnitsToHbridge(engineData.hbridge(hbridgeIndex).yType, engineData.hbridge(hbridgeIndex).yValue).ToString(format2)

        xText(X_DEADBAND).Text = ecuUnitsToHbridge(engineData.hbridge(hbridgeIndex).xType, engineData.hbridge(hbridgeIndex).xDeadBand).ToString(format1)
        xText(Y_DEADBAND).Text = ecuUnitsToHbridge(engineData.hbridge(hbridgeIndex).yType, engineData.hbridge(hbridgeIndex).yDeadBand).ToString(format2)

        If engineData.hbridge(myIndex).enable > 0 Then
            myEnable.Checked = True
        Else
            myEnable.Checked = False
        End If
        If engineData.hbridge(myIndex).invertFlag > 0 Then
            myInvert.Checked = True
        Else
            myInvert.Checked = False
        End If
        ' The flag is cleared before updateValues and stays False for callers such as SetupWindow.
        setupFlag = False
        Call updateValues()
#End Region
    End Sub
    ''' <summary>
    ''' Writes only when the checked state differs from the stored flag. A real change then
    ''' refreshes the enabled state and reassigns the two digital outputs.
    ''' frmMain.setupHbridgeChecks runs on every call, including during setup.
    ''' </summary>
    Private Sub myEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim flag As Boolean = False
        Dim temp As Byte

        Debug.Print("myEnable " & setupFlag)
        If Not setupFlag Then
            If myEnable.Checked Then
                temp = 1
            Else
                temp = 0
            End If
            With engineData.hbridge(myIndex)
                If .enable <> temp Then
                    .enable = temp
                    WriteHbridge(myIndex)


                    setupEnables()           ' disable/enable controls

                    Call setupDigitalOutputs()

                End If
            End With
        End If
        Call frmMain.setupHbridgeChecks()
    End Sub
    ''' <summary>
    ''' Channel n owns digital outputs 2n (magnitude) and 2n+1 (direction); for example, n=3 uses
    ''' outputs 6 and 7. Enabling switches them to the H-bridge types and disabling switches them
    ''' off.
    ''' </summary>
    Private Sub setupDigitalOutputs()
        Dim mag As Byte = myIndex * 2
        Dim dir As Byte = mag + 1
        Dim flag As Boolean = False
        Dim resetFlag As Boolean = False

        If engineData.hbridge(myIndex).enable > 0 Then
            If engineData.digitalOutputType(mag) <> DIGITAL_OUTPUT_TYPE_HBRIDGE_PWM Then
                engineData.digitalOutputType(mag) = DIGITAL_OUTPUT_TYPE_HBRIDGE_PWM
                flag = True
            End If
            If engineData.digitalOutputType(dir) <> DIGITAL_OUTPUT_TYPE_HBRIDGE_DIRECTION Then
                engineData.digitalOutputType(dir) = DIGITAL_OUTPUT_TYPE_HBRIDGE_DIRECTION
                flag = True
            End If
        Else
            If engineData.digitalOutputType(mag) <> DIGITAL_OUTPUT_TYPE_OFF Then
                engineData.digitalOutputType(mag) = DIGITAL_OUTPUT_TYPE_OFF
                flag = True
                resetFlag = True
            End If
            If engineData.digitalOutputType(dir) <> DIGITAL_OUTPUT_TYPE_OFF Then
                engineData.digitalOutputType(dir) = DIGITAL_OUTPUT_TYPE_OFF
                flag = True
                resetFlag = True
            End If
        End If
        ' Output arrays are written only if a type actually changed. The digital output form is
        ' refreshed only when visible, and its combo is rebuilt only on the disable path.
        If flag Then
            Call WriteDigitalArrays()
            If frmDigitalOutput.Visible Then
                If resetFlag Then
                    frmDigitalOutput.reBuildCombo(myIndex)
                End If
                frmDigitalOutput.UpdateForm()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same compare-then-write pattern as the Enable box. No reload follows, because no displayed
    ''' text depends on the invert flag.
    ''' </summary>
    Private Sub myInvertCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim flag As Boolean = False
        Dim temp As Byte

        If Not setupFlag Then
            If myInvert.Checked Then
                temp = 1
            Else
                temp = 0
            End If
            With engineData.hbridge(myIndex)
                If .invertFlag <> temp Then
                    .invertFlag = temp
                    Call WriteHbridge(myIndex)
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Re-lays out the controls on every resize after setup; ResizeEnd then saves the final
    ''' geometry once the drag is over.
    ''' </summary>
    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Not setupFlag Then
            moveForm()
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
    End Sub
    ''' <summary>
    ''' Caption for the X or Y grid row; any code without a case shows "Unknown".
    ''' </summary>
    Private Function pickLabel(ByVal index As Byte) As String
        Dim mystring As String = ""
        Select Case index
            Case HBRIDGE_TYPE_OFF
                mystring = "Not Used"
            Case HBRIDGE_TYPE_RPM
                mystring = "RPM"
            Case HBRIDGE_TYPE_MAP
                mystring = "MAP"
            Case HBRIDGE_TYPE_TPS
                mystring = "TPS"
            Case Else
                mystring = "Unknown"
        End Select
        Return mystring
    End Function
    ''' <summary>
    ''' RPM gets whole numbers, TPS one decimal and MAP two; any other code falls back to whole
    ''' numbers.
    ''' </summary>
    Private Function pickFormat(ByVal myType As Byte) As String
        Dim format As String

        Select Case myType
            Case HBRIDGE_TYPE_RPM
                format = "F0"
            Case HBRIDGE_TYPE_TPS
                format = "F1"
            Case HBRIDGE_TYPE_MAP
                format = "F2"
            Case Else
                format = "F0"
        End Select
        Return format

    End Function
    ''' <summary>
    ''' RPM and unrecognised types pass the raw ECU value through; TPS and MAP go through the shared
    ''' percent and pressure conversions. hbridgeToEcuUnits is the inverse.
    ''' </summary>
    Private Function ecuUnitsToHbridge(ByVal myType As Byte, ByVal x As Short) As Single
        Dim value As Single

        Select Case myType
            Case HBRIDGE_TYPE_RPM
                value = x
            Case HBRIDGE_TYPE_TPS
                value = EcuUnitsToPercent(x)
            Case HBRIDGE_TYPE_MAP
                value = EcuUnitsToPressure(x)
            Case Else
                value = x
        End Select
        Return value

    End Function
    ''' <summary>
    ''' The conversion is done in Single and the result returned as Short, so it rounds to the
    ''' nearest whole ECU unit; for example, 1500.6 becomes 1501.
    ''' </summary>
    Private Function hbridgeToEcuUnits(ByVal mytype As Byte, ByVal value As Single) As Short
        Dim x As Single

        Select Case mytype
            Case HBRIDGE_TYPE_RPM
                x = value
            Case HBRIDGE_TYPE_TPS
                x = PercentToEcuUnits(value)
            Case HBRIDGE_TYPE_MAP
                x = PressureToEcuUnits(value)
            Case Else
                x = value
        End Select
        Return x
    End Function
    ''' <summary>
    ''' The live reading for an axis type, with units for TPS and MAP. OFF shows empty, an unknown
    ''' type shows "unknown", and the offline case shows "-".
    ''' </summary>
    Private Function pickValueWithUnits(ByVal myType As Byte) As String
        Dim mystring As String = ""

        If ecuOnline Then
            Select Case myType
                Case HBRIDGE_TYPE_RPM
                    mystring = realTimeData.rpm.cal.ToString("F0")
                Case HBRIDGE_TYPE_TPS
                    mystring = realTimeData.tps.cal.ToString("F1") & " " & realTimeData.tps.unit
                Case HBRIDGE_TYPE_MAP
                    mystring = realTimeData.map.cal.ToString("F1") & " " & realTimeData.map.unit
                Case HBRIDGE_TYPE_OFF
                    mystring = ""
                Case Else
                    mystring = "unknown"
            End Select
        Else
            mystring = "-"
        End If

        Return mystring
    End Function
    ''' <summary>
    ''' The Tag identifies which of the eight fields lost focus. Percent fields convert to Byte ECU
    ''' units and time fields to UShort ECU units.
    ''' </summary>
    Private Sub mytext_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim pwmValue As Byte
        Dim timeValue As UShort
        Dim flag As Boolean = False
        Dim temp As Byte
        Dim value As Single


        If Not setupFlag Then
            temp = CType(CType(sender, MyTextBox).Tag, Byte)
            value = mytext(temp).myValue
            Select Case temp
                Case FOR_HOLD
                    ' Comparing in ECU units means that re-entering a value that converts to the
                    ' same stored unit causes no write.
                    pwmValue = PwmToEcuUnits(value)
                    If pwmValue <> engineData.hbridge(myIndex).forwardHoldValue Then
                        engineData.hbridge(myIndex).forwardHoldValue = pwmValue
                        flag = True
                    End If
                Case BACK_HOLD
                    pwmValue = PwmToEcuUnits(value)
                    If pwmValue <> engineData.hbridge(myIndex).backwardHoldValue Then
                        engineData.hbridge(myIndex).backwardHoldValue = pwmValue
                        flag = True
                    End If
                Case FOR_PEAK
                    pwmValue = PwmToEcuUnits(value)
                    If pwmValue <> engineData.hbridge(myIndex).forwardPeakValue Then
                        engineData.hbridge(myIndex).forwardPeakValue = pwmValue
                        flag = True
                    End If
                Case BACK_PEAK
                    pwmValue = PwmToEcuUnits(value)
                    If pwmValue <> engineData.hbridge(myIndex).backwardPeakValue Then
                        engineData.hbridge(myIndex).backwardPeakValue = pwmValue
                        flag = True
                    End If

                Case FOR_HOLD_TO_PEAK_TIME
                    timeValue = TimeToEcuUnits(value)
                    If timeValue <> engineData.hbridge(myIndex).forwardHoldToPeakTime Then
                        engineData.hbridge(myIndex).forwardHoldToPeakTime = timeValue
                        flag = True
                    End If
                Case BACK_HOLD_TO_PEAK_TIME
                    timeValue = TimeToEcuUnits(value)
                    If timeValue <> engineData.hbridge(myIndex).backwardHoldToPeakTime Then
                        engineData.hbridge(myIndex).backwardHoldToPeakTime = timeValue
                        flag = True
                    End If
                Case FOR_PEAK_TIME
                    timeValue = TimeToEcuUnits(value)
                    If timeValue <> engineData.hbridge(myIndex).forwardPeakTIme Then
                        engineData.hbridge(myIndex).forwardPeakTIme = timeValue
                        flag = True
                    End If
                Case BACK_PEAK_TIME
                    timeValue = TimeToEcuUnits(value)
                    If timeValue <> engineData.hbridge(myIndex).backwardPeakTime Then
                        engineData.hbridge(myIndex).backwardPeakTime = timeValue
                        flag = True
                    End If

                Case Else
                    MsgBox("frmHbridge: myText")
            End Select
            ' After a write, loadData redisplays all fields from the stored units, replacing what
            ' was typed with the converted-back value.
            If flag Then
                WriteHbridge(myIndex)
                loadData()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Sets entry limits and formats: 0-100 with one decimal for the percent fields, 0-2.55 with
    ''' two decimals for the time fields, and ±30000 for the axis fields, whose formats come from
    ''' fixFormat.
    ''' </summary>
    Private Sub setupText()
        Dim pwm() As Object

        Dim times() As Object
        Dim i As Integer
        Dim j As Integer


        ReDim pwm(3)
        pwm(0) = FOR_HOLD
        pwm(1) = FOR_PEAK
        pwm(2) = BACK_HOLD
        pwm(3) = BACK_PEAK

        ReDim times(3)
        times(0) = FOR_HOLD_TO_PEAK_TIME
        times(1) = FOR_PEAK_TIME
        times(2) = BACK_HOLD_TO_PEAK_TIME
        times(3) = BACK_PEAK_TIME


        ' pwm and times hold the field constants, so each loop visits exactly the four fields of
        ' one kind.
        For i = 0 To UBound(pwm)
            With mytext(pwm(i))
                .myMinValue = 0.0F
                .myMaxValue = 100.0F
                .myFormat = "F1"
            End With
        Next
        For i = 0 To UBound(times)
            With mytext(times(i))
                .myMinValue = 0.0F
                .myMaxValue = 2.55F
                .myFormat = "F2"
            End With
        Next
        For i = X_VALUE To Y_DEADBAND
            With xText(i)
                .myMaxValue = 30000.0F
                .myMinValue = -30000.0F
            End With
        Next
    End Sub
    ''' <summary>
    ''' Stores the selected position directly as the type or logic code. Changing a type does not
    ''' convert the stored value or deadband; loadData simply redisplays the same raw ECU numbers
    ''' through the new type's conversion and format.
    ''' </summary>
    Private Sub xComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim temp As Byte
        Dim flag As Boolean = False

        index = CType(CType(sender, MyComboBox).Tag, Integer)

        If Not setupFlag Then
            temp = xCombo(index).SelectedIndex
            Select Case index
                Case X_TYPE
                    If engineData.hbridge(myIndex).xType <> temp Then
                        engineData.hbridge(myIndex).xType = temp
                        flag = True
                    End If
                Case X_LOGIC
                    If engineData.hbridge(myIndex).xlogic <> temp Then
                        engineData.hbridge(myIndex).xlogic = temp
                        flag = True
                    End If
                Case Y_TYPE
                    If engineData.hbridge(myIndex).yType <> temp Then
                        engineData.hbridge(myIndex).yType = temp
                        flag = True
                    End If
                Case Y_LOGIC
                    If engineData.hbridge(myIndex).ylogic <> temp Then
                        engineData.hbridge(myIndex).ylogic = temp
                        flag = True
                    End If
            End Select

            ' The reload also refreshes the grid captions and text formats, which depend on the
            ' axis types.
            If flag Then
                Call WriteHbridge(myIndex)
                Call loadData()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts using the axis's current type, so a value and its deadband on the same axis always
    ''' use the same scaling.
    ''' </summary>
    Private Sub xtext_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Byte
        Dim flag As Boolean = False
        Dim temp As Short
        Dim value As Single
        Dim hbridgeIndex As Integer

        If Not setupFlag Then
            index = CType(CType(sender, MyTextBox).Tag, Byte)
            value = xText(index).myValue

            hbridgeIndex = myIndex
            Select Case index
                Case X_VALUE
                    ' Any change stored on this axis is followed by WriteHbridge and a full reload
                    ' below.
                    temp = hbridgeToEcuUnits(engineData.hbridge(hbridgeIndex).xType, value)
                    If temp <> engineData.hbridge(hbridgeIndex).xValue Then
                        engineData.hbridge(hbridgeIndex).xValue = temp
                        flag = True
                    End If
                Case X_DEADBAND
                    temp = hbridgeToEcuUnits(engineData.hbridge(hbridgeIndex).xType, value)
                    If temp <> engineData.hbridge(hbridgeIndex).xDeadBand Then
                        engineData.hbridge(hbridgeIndex).xDeadBand = temp
                        flag = True
                    End If

                Case Y_VALUE
                    temp = hbridgeToEcuUnits(engineData.hbridge(hbridgeIndex).yType, value)
                    If temp <> engineData.hbridge(hbridgeIndex).yValue Then
                        engineData.hbridge(hbridgeIndex).yValue = temp
                        flag = True
                    End If
                Case Y_DEADBAND
                    temp = hbridgeToEcuUnits(engineData.hbridge(hbridgeIndex).yType, value)
                    If temp <> engineData.hbridge(hbridgeIndex).yDeadBand Then
                        engineData.hbridge(hbridgeIndex).yDeadBand = temp
                        flag = True
                    End If
                Case Else
                    MsgBox("xtext Error")
            End Select
            If flag Then
                WriteHbridge(myIndex)
                loadData()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Every editing control follows the stored enable flag. The Enable and Invert boxes and the
    ''' grid are not touched, so a disabled bridge can still be re-enabled.
    ''' </summary>
    Private Sub setupEnables()
        Dim flag As Boolean
        Dim i As Integer

        Dim temp As Color
        If engineData.hbridge(myIndex).enable > 0 Then
            flag = True
            temp = Color.Blue
        Else
            flag = False
            temp = DISABLE_COLOR
        End If


        For i = 0 To UBound(myframe)
            myframe(i).Enabled = flag
        Next
        For i = 0 To UBound(mylabel)
            mylabel(i).Enabled = flag
        Next
        For i = 0 To UBound(mytext)
            mytext(i).Enabled = flag
        Next
        For i = 0 To UBound(xLabel)
            xLabel(i).Enabled = flag
        Next
        For i = 0 To UBound(xText)
            xText(i).Enabled = flag
        Next
        For i = 0 To UBound(xCombo)
            xCombo(i).Enabled = flag
        Next


    End Sub
    ''' <summary>
    ''' Draws each tab caption centred in its bounds, bold when the tab is drawn as selected and
    ''' regular otherwise. Drawing is skipped while setupFlag is True.
    ''' </summary>
    Private Sub hbridgeTab_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles hbridgeTabControl.DrawItem
        ' This code will render a "tabcontrol"
        Dim g As Graphics
        Dim q As Brush = System.Drawing.Brushes.Black
        Dim f As Font
        Dim myTabPage As Drawing.Rectangle
        Dim sStringFormat As StringFormat = New StringFormat()


        If Not setupFlag Then
            Dim ctlTab As TabControl = CType(sender, TabControl)        ' Set the Sender as TabCcontrol
            sStringFormat.Alignment = StringAlignment.Center
            sStringFormat.LineAlignment = StringAlignment.Center


            Dim sTabName As String      ' Our Custom Tab will use this to store the name


            sTabName = ctlTab.TabPages(e.Index).Text               ' use e.index to grab the tab.text and store it in sTabname

            myTabPage = New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)     ' Bounds for out Rectangle.
            g = e.Graphics

            If e.State = DrawItemState.Selected Then
                f = New Font(ctlTab.Font, FontStyle.Bold)                   ' Create new Font style on the fly

                g.DrawString(sTabName, f, q, myTabPage, sStringFormat)
            Else
                f = New Font(ctlTab.Font, FontStyle.Regular)                   ' Create new Font style on the fly
                g.DrawString(sTabName, f, q, myTabPage, sStringFormat)
            End If
            ' A new Font is made for each draw, so it is disposed here, inside the guarded block
            ' where it was created.
            f.Dispose()
        End If
        ' The StringFormat is created on every call, so it is disposed even when the setupFlag
        ' guard skipped the drawing.
        sStringFormat.Dispose()
    End Sub
 End Class
