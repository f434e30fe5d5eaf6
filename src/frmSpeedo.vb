''' <summary>
''' Speedometer settings window. Load runs setupForm to build every control in code, and SetupWindow
''' then restores the saved geometry, clears setupFlag, lays the controls out and fills them from
''' engineData. The combo, text box and checkbox handlers write changed values back into engineData
''' and call frmEthernet.WriteOilInjection; combo and checkbox changes also run fixOutput, which
''' keeps digitalOutputType in step with the speedometer output channel. updateDisplay is called
''' from outside to show realTimeData in the grid, and the window's position is kept in SAVEWINDOW
''' slot windowNumber.
''' </summary>
Public Class frmSpeedo
    ''' <summary>
    ''' Index into SAVEWINDOW, set to 90 in the constructor; frmActivated writes the same 90 to
    ''' windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Stays True until SetupWindow runs, so moveform and every handler do nothing while setupForm
    ''' is still creating controls and adding combo items.
    ''' </summary>
    Private setupFlag As Boolean = True

    Private dataGrid As simpleGrid
    Private myEnable As CheckBox
    ''' <summary>
    ''' These row indexes are declared without As, so they are Object-typed fields, not constants.
    ''' Only rows 0 and 1 exist in the grid.
    ''' </summary>
    Private DATA_ROW_FREQUENCY = 0
    Private DATA_ROW_SPEED = 1
    Private DATA_ROW_PULSES = 2

    Dim myFrame As MyFrameBox
    ''' <summary>
    ''' VB array bounds are upper indexes, so there are 3 combos, 3 text boxes and 6 labels.
    ''' </summary>
    Private myCombo(2) As MyComboBox
    Private myText(2) As MyTextBox
    Private myLabel(5) As Label

    ''' <summary>
    ''' Each COMBO_ROW_ and TEXT_ROW_ value is also stored in the matching control's Tag, and the
    ''' handlers use it to find which engineData field to change.
    ''' </summary>
    Private COMBO_ROW_INPUT = 0
    Private COMBO_ROW_FILTER = 1
    Private COMBO_ROW_OUTPUT = 2
    Private TEXT_ROW_PULSE_PER_REV = 0
    Private TEXT_ROW_DISTANCE_PER_REV = 1
    Private TEXT_ROW_PULSE_PER_MILE = 2

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Text() = "Speedometer"
        windowNumber = 90
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        windowWithFocus = 90


    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' Only a close by the user marks the slot as not open, but the window state is saved on every
    ''' close. When overrideDisposeFlag is set, the form is hidden instead of disposed, so the same
    ''' instance can be shown again by SetupWindow.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing


        If e.CloseReason = CloseReason.UserClosing Then
            SAVEWINDOW(windowNumber).open = False
        End If
        SAVEWINDOW(windowNumber).windowState = Me.WindowState
        If (overrideDisposeFlag) Then
            e.Cancel = True 'this cancels the close event.
            Me.Visible() = False
        End If

    End Sub

    Private Sub setupFrame()

        ' Column 0 holds the captions and column 1 holds the values that updateDisplay writes.
        dataGrid.Item(0, DATA_ROW_FREQUENCY).Value = "Frequency"
        dataGrid.Item(0, DATA_ROW_SPEED).Value = "Speed"

    End Sub
    ''' <summary>
    ''' Shows one of three states. When offline, the value column is blank. When online with the
    ''' speedometer disabled, it shows "--". When enabled, it shows live values with one decimal, so
    ''' a frequency of 123.456 becomes "123.5 Hz".
    ''' </summary>
    Public Sub updateDisplay()
        Dim i As Integer

        If ecuOnline Then
            If (engineData.speedoEnable <> 0) Then

                dataGrid.Item(1, DATA_ROW_FREQUENCY).Value = realTimeData.speedoFrequency.ToString("F1") + " Hz"
                dataGrid.Item(1, DATA_ROW_SPEED).Value = realTimeData.speedoSpeed.ToString("F1") + " MPH"
            Else
                For i = 0 To dataGrid.RowCount - 1
                    dataGrid.Item(1, i).Value = "--"
                Next i
            End If
        Else
            For i = 0 To dataGrid.RowCount - 1
                dataGrid.Item(1, i).Value = ""
            Next i
        End If

    End Sub
    ''' <summary>
    ''' Must run after Load, because it uses controls that setupForm creates. The saved top and left
    ''' are applied only while the form is Normal, before the saved windowState is applied; the
    ''' client size is reset to 580 by 215 every time.
    ''' </summary>
    Public Sub SetupWindow()

        SAVEWINDOW(windowNumber).open = True


        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = SAVEWINDOW(windowNumber).top
            Me.Left = SAVEWINDOW(windowNumber).left

            Me.ClientSize = New System.Drawing.Point(580, 215)
        End If

        Me.WindowState = SAVEWINDOW(windowNumber).windowState
        Me.Visible = True

        setupFrame()

        ' Cleared before moveform and loadData, because moveform does nothing while the flag is
        ' set. Handlers that fire during loadData find values equal to engineData, so they write
        ' nothing.
        setupFlag = False

        moveform()
        loadData()
    End Sub

    ''' <summary>
    ''' Bounds are stored only in the Normal state, so a maximized or minimized size never
    ''' overwrites the restore position. It is called at the end of each user resize.
    ''' </summary>
    Public Sub SaveFormPosition()


        If (Me.WindowState = FormWindowState.Normal) Then

            SAVEWINDOW(windowNumber).top = Me.Top
            SAVEWINDOW(windowNumber).left = Me.Left
            SAVEWINDOW(windowNumber).width = Me.Width
            SAVEWINDOW(windowNumber).height = Me.Height
        End If

    End Sub
    Private Sub frmLaunchControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call setupForm()
    End Sub
    ''' <summary>
    ''' Puts the checkbox at the top left and the grid under it. The frame sits to the right of the
    ''' grid and stretches to the client edges with a 10 px margin. The labels stack 15 px apart,
    ''' and each input lines up with its label: combos beside labels 0, 3 and 4, text boxes beside
    ''' labels 1, 2 and 5.
    ''' </summary>
    Private Sub moveform()
        If Not setupFlag Then
            myEnable.Location() = New System.Drawing.Point(10, 10)

            dataGrid.Location() = New System.Drawing.Point(10, myEnable.Bottom + 7)

            myFrame.Location() = New System.Drawing.Point(dataGrid.Right + 10, myEnable.Top)
            myFrame.Width = Me.ClientSize.Width - myFrame.Left - 10

            myFrame.Height = Me.ClientSize.Height - myFrame.Top - 10

            myLabel(0).Location() = New System.Drawing.Point(10, 20)
            For i = 1 To UBound(myLabel)
                myLabel(i).Location() = New System.Drawing.Point(10, myLabel(i - 1).Bottom + 15)
            Next i
            ' All inputs share one left edge, taken from the auto-sized width of label 2 plus 20.
            Dim LeftPos As Integer = myLabel(2).Width + 20
            ' LabelToTextBoxOffset raises each input by that amount so its text lines up with the
            ' label's baseline.
            myCombo(COMBO_ROW_INPUT).Location() = New System.Drawing.Point(LeftPos, myLabel(0).Top - LabelToTextBoxOffset)
            myCombo(COMBO_ROW_FILTER).Location() = New System.Drawing.Point(LeftPos, myLabel(3).Top - LabelToTextBoxOffset)
            myCombo(COMBO_ROW_OUTPUT).Location() = New System.Drawing.Point(LeftPos, myLabel(4).Top - LabelToTextBoxOffset)

            myText(TEXT_ROW_PULSE_PER_REV).Location() = New System.Drawing.Point(LeftPos, myLabel(1).Top - LabelToTextBoxOffset)
            myText(TEXT_ROW_DISTANCE_PER_REV).Location() = New System.Drawing.Point(LeftPos, myLabel(2).Top - LabelToTextBoxOffset)
            myText(TEXT_ROW_PULSE_PER_MILE).Location() = New System.Drawing.Point(LeftPos, myLabel(5).Top - LabelToTextBoxOffset)


        End If

    End Sub
    ''' <summary>
    ''' Builds all the controls and wires their handlers; it runs once, from Load.
    ''' </summary>
    Private Sub setupForm()

        myEnable = New CheckBox
        Me.Controls.Add(myEnable)

        With myEnable
            .Text = "Enable"

            AddHandler .CheckedChanged, AddressOf myEnableCheckChanged
        End With

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)

        With dataGrid
            .RowCount = 2
            .ColumnCount = 2

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            ' Grid size follows from rows and columns: 2 rows of 24 px plus 4 gives a height of
            ' 52, and 2 columns of 100 plus 1 each gives a width of 202.
            Dim height As Integer = 0

            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                height += .Rows(i).Height
            Next
            height += 4

            .Columns(0).Width = 100
            .Columns(1).Width = 100

            Dim width As Integer = 0

            For i = 0 To .ColumnCount - 1
                width = width + .Columns(i).Width + 1
            Next

            ' With no selection, selection colours copied from the normal colours and Enabled
            ' False, the grid never shows a highlighted cell.
            .ClearSelection()
            .Size = New Point(width, height)


            For j = 0 To .ColumnCount - 1
                For i = 0 To .RowCount - 1
                    .Item(j, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(j, i).Style.Format = "F0"
                    .Item(j, i).Style.BackColor = Color.Blue
                    .Item(j, i).Style.ForeColor = Color.White
                    .Item(j, i).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    .Item(j, i).Style.SelectionBackColor = .Item(j, i).Style.BackColor
                    .Item(j, i).Style.SelectionForeColor = .Item(j, i).Style.ForeColor
                Next
            Next

        End With


        myFrame = New MyFrameBox
        Me.Controls.Add(myFrame)

        With myFrame
            .Text = "Speedometer"

        End With


        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            myFrame.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
            End With
        Next i

        myLabel(0).Text = "Input Channel"
        myLabel(1).Text = "Pulses Per Tire Revolution"
        myLabel(2).Text = "Distance Per Tire Revolution (in)"
        myLabel(3).Text = "Filter"
        myLabel(4).Text = "Output Channel"
        myLabel(5).Text = "Pulse Per Mile"


        For i = 0 To UBound(myCombo)
            myCombo(i) = New MyComboBox
            myFrame.Controls.Add(myCombo(i))
            With myCombo(i)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Width = 150
                .MyFormatFlag = TextFormatFlags.HorizontalCenter

                .Items.Clear()
                .Tag = i
                AddHandler .SelectedIndexChanged, AddressOf myComboSelectedIndexChanged
            End With
        Next i


        ' Item order matters, because a combo's SelectedIndex is stored directly as the engineData
        ' value. Index n in each list must match the value n expected in engineData.
        For i = 0 To UBound(speedoOutputArray)
            myCombo(COMBO_ROW_OUTPUT).Items.Add(speedoOutputArray(i))
        Next

        For i = 0 To UBound(speedoFrequencyTypeArray)
            myCombo(COMBO_ROW_INPUT).Items.Add(speedoFrequencyTypeArray(i))
        Next


        With myCombo(COMBO_ROW_FILTER)

            For i = 0 To UBound(filterTypeArray)
                .Items.Add(filterTypeArray(i))
            Next
        End With

        For i = 0 To UBound(myText)
            myText(i) = New MyTextBox
            myFrame.Controls.Add(myText(i))
            With myText(i)
                .TextAlign = HorizontalAlignment.Center
                ' Each box is limited to 0 through its myMaxValue: 3000 for the two per-revolution
                ' fields and 30000 for pulses per mile.
                .myMinValue = 0
                AddHandler .LostFocus, AddressOf mytextLostFocus
                .Width = 150
                .Tag = i
            End With

        Next i

        With myText(TEXT_ROW_PULSE_PER_REV)
            .myFormat = "F1"
            .myMaxValue = 3000
        End With

        With myText(TEXT_ROW_DISTANCE_PER_REV)
            .myFormat = "F1"
            .myMaxValue = 3000
        End With

        With myText(TEXT_ROW_PULSE_PER_MILE)
            .myFormat = "F0"
            .myMaxValue = 30000
        End With

    End Sub

    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        If Not setupFlag Then
            moveform()
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd


        SaveFormPosition()

    End Sub
    '*********************************************************************************************************************
    '*
    '*      LOAD DATA
    '****
    Private Sub loadData()

        Debug.Print("speedo: loadData")
        If engineData.speedoEnable > 0 Then
            myEnable.Checked = True
        Else
            myEnable.Checked = False
        End If

        With myText(TEXT_ROW_PULSE_PER_REV)
            ' Pulses per revolution and distance per revolution are stored in ECU units and shown
            ' converted by EcuUnitsToPercent. Pulses per mile is shown as stored. mytextLostFocus
            ' uses PercentToEcuUnits for the reverse step.
            .Text = EcuUnitsToPercent(engineData.speedoPulsesPerRev).ToString(.myFormat)
        End With

        With myText(TEXT_ROW_DISTANCE_PER_REV)
            .Text = EcuUnitsToPercent(engineData.speedoDistancePerRev).ToString(.myFormat)
        End With

        With myText(TEXT_ROW_PULSE_PER_MILE)
            .Text = engineData.speedoPulsesPerMile.ToString(.myFormat)
        End With

        With myCombo(COMBO_ROW_OUTPUT)
            ' Setting SelectedIndex raises SelectedIndexChanged. A stored value outside the item
            ' range makes this assignment throw ArgumentOutOfRangeException.
            .SelectedIndex = engineData.speedoOutputChannel
        End With

        With myCombo(COMBO_ROW_INPUT)
            .SelectedIndex = engineData.speedoInputChannel
        End With

        With myCombo(COMBO_ROW_FILTER)
            .SelectedIndex = engineData.speedoFilterType
        End With

    End Sub
    ''' <summary>
    ''' The sender's Tag selects the engineData field, and the new SelectedIndex becomes its Byte
    ''' value. A write is sent only when the value actually differs.
    ''' </summary>
    Private Sub myComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not setupFlag Then
            Dim NewValue As Boolean = False
            Dim index As Byte
            Dim myvalue As Byte
            index = CType(CType(sender, MyComboBox).Tag, Byte)

            myvalue = CType(CType(myCombo(index).SelectedIndex, Integer), Byte)

            NewValue = False
            Select Case index

                Case COMBO_ROW_FILTER
                    If engineData.speedoFilterType <> myvalue Then
                        engineData.speedoFilterType = myvalue
                        NewValue = True
                    End If

                Case COMBO_ROW_INPUT
                    If engineData.speedoInputChannel <> myvalue Then
                        engineData.speedoInputChannel = myvalue
                        NewValue = True
                    End If

                Case COMBO_ROW_OUTPUT
                    If engineData.speedoOutputChannel <> myvalue Then
                        engineData.speedoOutputChannel = myvalue
                        NewValue = True
                    End If

            End Select

            ' After WriteOilInjection, fixOutput runs so a new output channel or filter choice
            ' also updates the digital output assignments.
            If NewValue Then
                Call frmEthernet.WriteOilInjection()
                Call fixOutput()

            End If
        End If

    End Sub
    ''' <summary>
    ''' Keeps at most one digitalOutputType slot set to the speedometer type. When the speedometer
    ''' is disabled or has no output, every speedometer slot is turned off, and arrays are sent only
    ''' if one was found. Otherwise the chosen channel is set and all others are cleared. For
    ''' example, with output channel 3 and slot 1 set to speedometer, slot 1 becomes OFF, slot 3
    ''' becomes SPEEDO, and the arrays are always sent.
    ''' </summary>
    Private Sub fixOutput()
        Dim Flag = False
        Dim i As Integer
        If (engineData.speedoEnable = 0) Or (engineData.speedoOutputChannel = SPEEDO_OUTPUT_NONE) Then
            For i = 0 To UBound(engineData.digitalOutputType)
                If engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_SPEEDO Then
                    engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OFF
                    Flag = True
                End If
            Next
        Else
            If ((engineData.speedoEnable > 0) And (engineData.speedoOutputChannel <> SPEEDO_OUTPUT_NONE)) Then
                For i = 0 To UBound(engineData.digitalOutputType)
                    If (i <> engineData.speedoOutputChannel) And (engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_SPEEDO) Then
                        engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OFF
                    End If
                Next
                ' speedoOutputChannel is used directly as an index into digitalOutputType.
                engineData.digitalOutputType(engineData.speedoOutputChannel) = DIGITAL_OUTPUT_TYPE_SPEEDO
                Flag = True
            End If
        End If
        If Flag Then
            ' After the arrays are sent, the other open forms are refreshed so they show the
            ' changed digital outputs.
            Call frmEthernet.WriteDigitalArrays()
            Call updateAllFormsWithDigitalOutputs()
        End If
    End Sub
    ''' <summary>
    ''' Runs when a box loses focus and converts its myValue to a UInt16 for the field named by the
    ''' box's Tag. CUShort rounds to the nearest whole number, with halves going to even, and throws
    ''' OverflowException outside 0 to 65535. For example, 1234.6 pulses per mile is stored as 1235.
    ''' </summary>
    Private Sub mytextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not setupFlag Then

            Dim NewValue As Boolean = False

            Dim index As Byte
            Dim newFloatValue As Single
            Dim newIntegerValue As UInt16
            index = CType(CType(sender, MyTextBox).Tag, Byte)

            newFloatValue = CType(myText(index).myValue, Single)
            Select Case index
                Case TEXT_ROW_DISTANCE_PER_REV

                    ' Distance per revolution and pulses per revolution go through
                    ' PercentToEcuUnits before rounding, the reverse of the display conversion in
                    ' loadData.
                    newIntegerValue = CUShort(PercentToEcuUnits(newFloatValue))
                    If newIntegerValue <> engineData.speedoDistancePerRev Then
                        engineData.speedoDistancePerRev = newIntegerValue
                        NewValue = True
                    End If

                Case TEXT_ROW_PULSE_PER_MILE

                    newIntegerValue = CUShort(newFloatValue)
                    If newIntegerValue <> engineData.speedoPulsesPerMile Then
                        engineData.speedoPulsesPerMile = newIntegerValue
                        NewValue = True
                    End If

                Case TEXT_ROW_PULSE_PER_REV
                    newIntegerValue = CUShort(PercentToEcuUnits(newFloatValue))
                    If newIntegerValue <> engineData.speedoPulsesPerRev Then
                        engineData.speedoPulsesPerRev = newIntegerValue
                        NewValue = True
                    End If

                Case Else
                    MsgBox("wrong")
            End Select

            If NewValue Then
                Call frmEthernet.WriteOilInjection()
                ' Reloading refills every box from engineData, so the text shows the value after
                ' the round trip through ECU units and rounding.
                Call loadData()
            End If
        End If


    End Sub
    ''' <summary>
    ''' The checkbox maps to 1 when checked and 0 when clear. A change is sent, then fixOutput
    ''' assigns or clears the speedometer output to match.
    ''' </summary>
    Private Sub myEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myvalue As Byte

        If Not setupFlag Then

            If myEnable.Checked Then
                myvalue = 1
            Else
                myvalue = 0
            End If
            If myvalue <> engineData.speedoEnable Then
                engineData.speedoEnable = myvalue
                Call frmEthernet.WriteOilInjection()
                Call fixOutput()

            End If

        End If
    End Sub

End Class
