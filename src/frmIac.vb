Option Explicit On

Partial Public Class frmIac
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These two controls are Public, so code outside the class can read or set them. Each is wired
    ''' to its own handler in SetupButtons: EnableCheckedChanged for the check box and
    ''' resetButtonClick for the button.
    ''' </summary>
    Public enableCheck As CheckBox
    Public resetButton As Button

    ''' <summary>
    ''' A class-level Dim makes these private fields. They stay Nothing until SetupButtons creates
    ''' them, so any handler or method that touches them before then will fail.
    ''' </summary>
    Dim modeCombo As MyComboBox
    Dim modeLabel As Label
    Dim outputCombo As MyComboBox
    Dim outputLabel As Label
    Dim directionCombo As MyComboBox
    Dim directionLabel As Label
    Private pwmLabel As Label

    ''' <summary>
    ''' dataGrid is a disabled 16-row by 2-column display that SetupButtons sizes exactly to its
    ''' contents. The field grid is also created there, but it is never added to any control
    ''' collection in this file.
    ''' </summary>
    Dim dataGrid As simpleGrid
    Dim manualLabel As Label
    ''' <summary>
    ''' The trackbar spans 0 to 255, and manualTrackBarValueChanged runs on every change to its
    ''' value.
    ''' </summary>
    Dim manualTrackBar As TrackBar

    ''' <summary>
    ''' The six pages are added to iacTab in the order they are declared here, and that order sets
    ''' their left-to-right position on the tab strip.
    ''' </summary>
    Dim setupTab As TabPage
    Dim setPointTab As TabPage
    Dim fuelTab As TabPage
    Dim ignitionTab As TabPage
    Dim bumpTab As TabPage
    Dim adaptiveTab As TabPage
    Dim infoText As TextBox

    ''' <summary>
    ''' These three controls make up the row that follows the "Disable RPM control when" caption on
    ''' the setup tab.
    ''' </summary>
    Dim disableChannel As MyComboBox
    Dim disableTextBox As MyTextBox
    Dim disableCondition As MyComboBox

    ''' <summary>
    ''' Its caption matches the message updateInfoText shows for the five-wire type when
    ''' iacFiveWireUserOtherPortsFlag is nonzero.
    ''' </summary>
    Dim fiveWirePortCheckBox As CheckBox
    ''' <summary>
    ''' stepperFrame holds the sensor labels and combos with an index above 2.
    ''' </summary>
    Dim stepperFrame As MyFrameBox
    Dim grid As simpleGrid

    ''' <summary>
    ''' Builds every control in code, wires each handler, then runs the configuration routines,
    ''' loadData and layout. The handlers are attached before loadData runs, so any value loadData
    ''' places into these controls can fire their handlers.
    ''' </summary>
    Private Sub SetupButtons()
        Dim X, Y As Integer
        Dim i, j As Integer
        grid = New simpleGrid()
        dataGrid = New simpleGrid()
        Me.Controls.Add(dataGrid)

        With dataGrid
            .RowCount = 16
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            ' Y adds each row height plus one pixel. For 16 rows at 24 pixels that gives 16 × 25 =
            ' 400.
            Y = 0
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                Y += .Rows(i).Height + 1
            Next
            .Columns(0).Width = 150
            .Columns(1).Width = 100

            ' X adds each column width plus one pixel: 151 + 101 = 252. With scroll bars off, this
            ' exact 252 × 400 size is what keeps every cell visible.
            X = 0
            For i = 0 To .ColumnCount - 1
                X += .Columns(i).Width + 1
            Next


            .ClearSelection()
            ' The Point is converted to a Size, with X becoming the width and Y the height.
            .Size = New Point(X, Y)

            ' Item(i, j) takes the column first and the row second, so i walks columns and j walks
            ' rows. Format "F0" shows numbers with no decimals, so 12.7 appears as "13". The
            ' selection colours are copied from the normal colours so a selected cell looks the
            ' same as the others.
            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.BackColor = Color.Blue
                    .Item(i, j).Style.ForeColor = Color.White
                    .Item(i, j).Style.Font = New Font("Arial", CSng(fontSize10), FontStyle.Regular)
                    .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
                    .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor
                Next
            Next

        End With

        enableCheck = New CheckBox()
        Me.Controls.Add(enableCheck)

        With enableCheck
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf EnableCheckedChanged
        End With

        resetButton = New Button()
        Me.Controls.Add(resetButton)

        With resetButton
            .Text = "Reset Home"
            AddHandler .Click, AddressOf resetButtonClick
        End With

        ' Each tab header is a fixed 100 × 20. Because DrawMode is OwnerDrawFixed, the headers are
        ' painted through the control's DrawItem event rather than by the control itself.
        iacTab = New TabControl()
        Me.Controls.Add(iacTab)
        With iacTab
            .Appearance = System.Windows.Forms.TabAppearance.Normal
            .DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
            .SizeMode = TabSizeMode.Fixed
            .ItemSize = New Drawing.Size(100, 20)
        End With

        setupTab = New TabPage()
        iacTab.Controls.Add(setupTab)
        setupTab.Text = "Setup"

        setPointTab = New TabPage()
        iacTab.Controls.Add(setPointTab)
        setPointTab.Text = "Set Point"

        fuelTab = New TabPage()
        iacTab.Controls.Add(fuelTab)
        fuelTab.Text = "Fuel"

        ignitionTab = New TabPage()
        iacTab.Controls.Add(ignitionTab)
        ignitionTab.Text = "Ignition"

        bumpTab = New TabPage()
        iacTab.Controls.Add(bumpTab)
        bumpTab.Text = "Idle Bump"

        adaptiveTab = New TabPage()
        iacTab.Controls.Add(adaptiveTab)
        adaptiveTab.Text = "Adaptive"

        modeLabel = New Label()
        setupTab.Controls.Add(modeLabel)

        With modeLabel
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .AutoSize = True
            .Text = "Mode"
        End With


        ' The items are added in the order of iacModeTypeArray, so SelectedIndex matches the array
        ' index. The same holds for the output and direction combos below.
        modeCombo = New MyComboBox()
        setupTab.Controls.Add(modeCombo)

        With modeCombo
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .Width = 150
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For i = 0 To UBound(iacModeTypeArray)
                .Items.Add(iacModeTypeArray(i))
            Next
            AddHandler .SelectedIndexChanged, AddressOf modeComboSelectedIndexChanged
        End With


        outputLabel = New Label()
        setupTab.Controls.Add(outputLabel)

        With outputLabel
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .AutoSize = True
            .Text = "Output Type"
        End With

        outputCombo = New MyComboBox()
        setupTab.Controls.Add(outputCombo)

        With outputCombo

            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .Width = 150
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For i = 0 To UBound(iacOutputTypeArray)
                .Items.Add(iacOutputTypeArray(i))
            Next

            AddHandler .SelectedIndexChanged, AddressOf outputComboSelectedIndexChanged
        End With


        ' Unlike its neighbours, pwmLabel goes on the form itself rather than the setup tab, and
        ' it gets no text here.
        pwmLabel = New Label()
        Me.Controls.Add(pwmLabel)

        With pwmLabel
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .AutoSize = True
        End With


        manualLabel = New Label()
        setupTab.Controls.Add(manualLabel)

        With manualLabel
            .Font = New Font("Arial", CSng(fontSize10), FontStyle.Regular)
            .AutoSize = True
            .Text = "Manual Position"
        End With

        manualTrackBar = New TrackBar()
        setupTab.Controls.Add(manualTrackBar)

        ' SmallChange sets the arrow-key step to 1 and LargeChange sets the page step to 10. The
        ' starting Value of 0 lies inside both the default range and the final range of 0 to 255.
        With manualTrackBar
            .Orientation = Windows.Forms.Orientation.Horizontal
            .TickStyle = Windows.Forms.TickStyle.None
            .Value = 0
            .SmallChange = 1
            .LargeChange = 10
            .Maximum = 255
            .Minimum = 0
            .Font = New Font("Arial", CSng(fontSize10), FontStyle.Regular)
            AddHandler .ValueChanged, AddressOf manualTrackBarValueChanged
        End With

        directionLabel = New Label()
        setupTab.Controls.Add(directionLabel)

        With directionLabel
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .AutoSize = True
            .Text = "Increase in Position"
        End With


        directionCombo = New MyComboBox()
        setupTab.Controls.Add(directionCombo)

        With directionCombo

            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .Width = 150
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For i = 0 To UBound(iacDirectionTypeArray)
                .Items.Add(iacDirectionTypeArray(i))
            Next

            AddHandler .SelectedIndexChanged, AddressOf directionComboSelectedIndexChanged
        End With

        ' myLabel and myText are parallel arrays. Each text box stores its index in Tag so the
        ' shared myTextLostFocus handler can tell which box lost focus. This block needs both
        ' arrays to reach at least index 11 and every slot named by a DATA_ROW constant.
        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label()
            setupTab.Controls.Add(myLabel(i))
            With myLabel(i)
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
                .AutoSize = True
            End With
            myText(i) = New MyTextBox()
            setupTab.Controls.Add(myText(i))
            With myText(i)
                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                AddHandler .LostFocus, AddressOf myTextLostFocus
            End With
        Next

        myLabel(0).Text = "Gain P"
        myLabel(1).Text = "Gain I"
        myLabel(2).Text = "Gain D"
        ' Slots 0 to 2 and 10 are created and labelled but hidden, so they still exist for any
        ' code that reads myText by index.
        myLabel(0).Visible = False
        myLabel(1).Visible = False
        myLabel(2).Visible = False
        myLabel(10).Visible = False

        myText(0).Visible = False
        myText(1).Visible = False
        myText(2).Visible = False
        myText(10).Visible = False

        myLabel(3).Text = "RPM Dead Band"
        myLabel(4).Text = "Max Load"
        myLabel(5).Text = "Max RPM"
        myLabel(6).Text = "Starting RPM"
        myLabel(7).Text = "Min Position"
        myLabel(8).Text = "Max Position"

        myLabel(9).Text = "Start Delay (sec)"
        myLabel(10).Text = "Update Time (sec)"
        myLabel(11).Text = "Start to Control Rate (sec)"
        ' These three slots are chosen by constants rather than literals. Whatever their names
        ' suggest, here they only pick which label receives each rate caption.
        myLabel(DATA_ROW_FUEL_COMP).Text = "Park to Control Rate (sec)"
        myLabel(DATA_ROW_FUEL_BUMP_COMP).Text = "Increase RPM Rate (sec)"
        myLabel(DATA_ROW_IGNITION_COMP).Text = "Decrease RPM Rate (sec)"

        ' Slots 7 and 8 are labelled above and then hidden, the same way as slots 0 to 2 and 10.
        myLabel(8).Visible = False
        myLabel(7).Visible = False

        myText(8).Visible = False
        myText(7).Visible = False

        stepperFrame = New MyFrameBox()
        setupTab.Controls.Add(stepperFrame)

        With stepperFrame
            .Text = "Stepper Motor"
        End With

        ' Place sensor labels and combos either within the stepper frame or on the setup tab
        For i = 0 To UBound(sensorLabel)
            ' The split is at index 2: indices 0 to 2 go on setupTab and 3 and up go inside
            ' stepperFrame. That means the Location of the higher ones is measured from the
            ' frame's corner, not the tab's.
            sensorLabel(i) = New Label()
            If i > 2 Then
                stepperFrame.Controls.Add(sensorLabel(i))
            Else
                setupTab.Controls.Add(sensorLabel(i))
            End If
            With sensorLabel(i)
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
                .AutoSize = True
            End With
            sensorCombo(i) = New MyComboBox()
            If i > 2 Then
                stepperFrame.Controls.Add(sensorCombo(i))
            Else
                setupTab.Controls.Add(sensorCombo(i))
            End If
            With sensorCombo(i)
                .Width = 150
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                ' Tag holds the index so the one shared sensorComboSelectedIndexChanged handler
                ' can tell which combo changed.
                .Tag = i
                .Items.Clear()
                AddHandler sensorCombo(i).SelectedIndexChanged, AddressOf sensorComboSelectedIndexChanged
            End With
        Next


        sensorLabel(0).Text = "RPM Filter"
        sensorLabel(1).Text = "Load Type"
        sensorLabel(2).Text = "Temperature"
        sensorLabel(3).Text = "Power"
        sensorLabel(4).Text = "Speed"
        sensorLabel(5).Text = "Range Extender"

        ' Lists are filled for combos 0, 1, 3, 4 and 5. Combo 2 (Temperature) gets no items in
        ' this method.
        For i = 0 To UBound(filterTypeArray)
            sensorCombo(0).Items.Add(filterTypeArray(i))
        Next

        For i = 0 To UBound(iacLoadTypeArray)
            sensorCombo(1).Items.Add(iacLoadTypeArray(i))
        Next

        For i = 0 To UBound(iacPowerLevelArray)
            sensorCombo(3).Items.Add(iacPowerLevelArray(i))
        Next

        For i = 0 To UBound(iacStepRateArray)
            sensorCombo(4).Items.Add(iacStepRateArray(i))
        Next

        For i = 0 To UBound(iacRangeExtenderArray)
            sensorCombo(5).Items.Add(iacRangeExtenderArray(i))
        Next

        ' The info box is read-only and skipped by Tab. Its text is written by updateInfoText.
        infoText = New TextBox()
        Me.Controls.Add(infoText)
        With infoText
            .Multiline = True
            .ScrollBars = ScrollBars.Vertical
            .ReadOnly = True
            .TabStop = False
        End With


        For i = 0 To UBound(disableLabel)
            disableLabel(i) = New Label()
            setupTab.Controls.Add(disableLabel(i))
            With disableLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            End With
        Next

        disableLabel(0).Text = "Disable RPM control when"
        ' The second disable label starts with empty text.
        disableLabel(1).Text = ""


        disableChannel = New MyComboBox()
        setupTab.Controls.Add(disableChannel)

        With disableChannel
            For i = 0 To UBound(iacDisableChannelArray)
                .Items.Add(iacDisableChannelArray(i))
            Next
            .Width = 150
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            AddHandler .SelectedIndexChanged, AddressOf disableChannelSelectedIndexChanged
        End With


        disableCondition = New MyComboBox()
        setupTab.Controls.Add(disableCondition)

        ' Index 0 is "is On" and index 1 is "is Off". Any code that maps SelectedIndex back to a
        ' condition depends on this order.
        With disableCondition
            .Items.Clear()
            .Items.Add("is On")
            .Items.Add("is Off")
            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            AddHandler .SelectedIndexChanged, AddressOf disableConditionSelectedIndexChanged
        End With

        disableTextBox = New MyTextBox()
        setupTab.Controls.Add(disableTextBox)

        With disableTextBox
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
            AddHandler .LostFocus, AddressOf disableTextBoxLostFocus
        End With


        fiveWirePortCheckBox = New CheckBox()
        setupTab.Controls.Add(fiveWirePortCheckBox)

        With fiveWirePortCheckBox
            .Text = "Use Digital Ouputs 3,4,5 and 6"
            .AutoSize = True
            AddHandler .CheckedChanged, AddressOf fiveWirePortCheckBox_CheckChanged
        End With

        ' setupDisable runs both before and after loadData. The second call sees the values that
        ' loadData has just put into the controls.
        setupDisable()
        setupAutoFill()
        configureSetpointTab()
        configureIgnitionTab()
        configureFuelTab()
        configureBumpTab()
        configureAdvancedTab()
        loadData()
        setupDisable()
        moveForm()
        clearAllGrids()
    End Sub

    ''' <summary>
    ''' Rebuilds infoText from engineData each time, replacing whatever was there. It writes the
    ''' position-unit line, then an optional adaptive note, then a blank line and a message specific
    ''' to the IAC type.
    ''' </summary>
    Public Sub updateInfoText()
        Dim frequency As String
        Dim message As String
        Dim [type] As Byte

        If engineData.iacType <> IAC_TYPE_NOT_USED Then
            ' The stepper and five-wire (STAR) types report position in steps. Every other type
            ' that is in use reports PWM duty percent.
            If (engineData.iacType = IAC_TYPE_STEPPER Or engineData.iacType = IAC_TYPE_STAR) Then
                infoText.Text = "Position Units: Steps" & vbCrLf
            Else
                infoText.Text = "Position Units: PWM Duty Cycle Percent" & vbCrLf
            End If

            ' Any positive iacAdaptiveEnable adds the note. Zero or a negative value leaves it
            ' out.
            If engineData.iacAdaptiveEnable > 0 Then infoText.Text = infoText.Text & "* Includes Adaptive Offset" & vbCrLf

            frequency = ""
            message = ""
            [type] = engineData.iacType
            ' PWM types 0, 1, 4 and 5 look up their frequency through pwmFrequencyIndexA, and
            ' types 2, 3, 6 and 7 through pwmFrequencyIndexB. Format "F1" prints one decimal, so
            ' 122.07 shows as "122.1". The index must be within pwmFrequencyArray's bounds.
            If ([type] = IAC_TYPE_PWM_0 OrElse [type] = IAC_TYPE_PWM_1 OrElse [type] = IAC_TYPE_PWM_4 OrElse _
               [type] = IAC_TYPE_PWM_5) Then
                frequency = pwmFrequencyArray(engineData.pwmFrequencyIndexA).ToString("F1")
                message = "PWM Frequency = " & frequency & " Hz" & vbCrLf & "Configure In: " & vbCrLf & "  - Tuning" & vbCrLf & "  - Digital Outputs" & vbCrLf & "  - On/Off Control"
            ElseIf ([type] = IAC_TYPE_PWM_2 OrElse [type] = IAC_TYPE_PWM_3 OrElse [type] = IAC_TYPE_PWM_6 OrElse _
               [type] = IAC_TYPE_PWM_7) Then
                frequency = pwmFrequencyArray(engineData.pwmFrequencyIndexB).ToString("F1")
                message = "PWM Frequency = " & frequency & " Hz" & vbCrLf & "Configure In: " & vbCrLf & "  - Tuning" & vbCrLf & "  - Digital Outputs" & vbCrLf & "  - On/Off Control"
            ElseIf ([type] = IAC_TYPE_STAR) Then
                ' Any nonzero flag selects the outputs 3 to 6 wording, and zero selects 5 to 8.
                If engineData.iacFiveWireUserOtherPortsFlag <> 0 Then
                    message = "Five wire stepper uses Digital Outputs 3,4,5 and 6"
                Else
                    message = "Five wire stepper uses Digital Outputs 5,6,7 and 8"
                End If
            ElseIf ([type] = IAC_TYPE_STEPPER) Then
                ' do nothing
            ElseIf ([type] = IAC_TYPE_THREE_WIRE) Then
                ' Three-wire shares frequency index A with the first PWM group.
                frequency = pwmFrequencyArray(engineData.pwmFrequencyIndexA).ToString("F1")
                message = "Three wire PWM uses Digital Outputs 5 and 6" & vbCrLf & "PWM Frequency = " & frequency & " Hz" & vbCrLf & "Configure In: " & vbCrLf & "  - Tuning" & vbCrLf & "  - Digital Outputs" & vbCrLf & "  - On/Off Control"
            Else
                ' Any type value not handled by the branches above falls here.
                message = "Unknown Type"
            End If
            ' For the plain stepper type the message is empty, so the box ends with the unit line
            ' (and adaptive note, if any) followed by a trailing line break.
            infoText.Text = infoText.Text & vbCrLf & message
        Else
            ' When IAC is not used, the box is cleared completely, including the unit line.
            infoText.Text = ""
        End If

    End Sub

End Class
