''' <summary>
''' Shows and edits the per-model option byte frmGlobal.engineData.modelSpecificSetup: eight check
''' boxes map one-to-one onto its bits, and a read-only grid lists the input and output pin
''' functions for the selected model. The constructor builds the controls. SetupWindow then restores
''' the saved position from frmGlobal.saveWindow(windowNumber), titles the form and fills the boxes
''' and grid through SetupFrame and setupGrid, and sizes the grid through moveGrid. setupFlag is
''' shared by all these paths: while it is True, Resize does nothing and check-box changes are not
''' written back. Once it is False, any user tick rebuilds the byte, stores it globally and passes
''' it on through frmGlobal and frmEthernet.
''' </summary>
Public Class frmYfz

    ''' <summary>
    ''' Slot index into frmGlobal.saveWindow for this window's saved open flag, state and bounds;
    ''' frmActivated writes the same value, 24, into frmGlobal.windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Suppresses resize layout and check-box write-back while True; it starts True in the
    ''' constructor and stays so until SetupWindow finishes.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Eight boxes, indices 0 to 7, one per bit of the option byte, with box i standing for the
    ''' value 2^i.
    ''' </summary>
    Dim myCheckbox(7) As CheckBox
    Dim grid As MyOtherDataGridView
    Dim notes As Label

    Sub New()
        Dim i As Integer

        setupFlag = True
        InitializeComponent()

        windowNumber = 24

        For i = 0 To UBound(myCheckbox)
            myCheckbox(i) = New CheckBox
            ' Boxes stack 20 pixels apart from y = 15, so box 7 sits at y = 155, left of the grid,
            ' which setupGrid places at x = 250.
            myCheckbox(i).Location = New Point(30, 15 + (i * 20))
            myCheckbox(i).Tag = i
            myCheckbox(i).AutoSize = True
            myCheckbox(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            Me.Controls.Add(myCheckbox(i))
            ' Every box shares one handler, which rereads all eight boxes rather than just the
            ' sender.
            AddHandler myCheckbox(i).CheckedChanged, AddressOf myCheckBox_CheckedChanged
        Next i

        grid = New MyOtherDataGridView
        Me.Controls.Add(Me.grid)
        notes = New Label
        Me.Controls.Add(Me.notes)
        With notes
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = ""
            .AutoSize = True
        End With


    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 24
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Dim reason As CloseReason = e.CloseReason

        If reason = CloseReason.UserClosing Then
            ' Only a user close clears the saved open flag; closes for other reasons leave it as
            ' it was, while the window state is saved for every close.
            frmGlobal.saveWindow(windowNumber).open = False
        End If

        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState

        ' With the override set, the close is cancelled and the form is only hidden, so this
        ' instance and its controls stay in use.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Sub SetupWindow()

        frmGlobal.saveWindow(windowNumber).open = True

        ' Saved bounds are applied only in the Normal state; the fixed client size of 870 by 300
        ' then replaces the saved width and height.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
            Me.ClientSize = New Size(870, 300)
        End If

        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True
        ' The flag keeps the Checked assignments in SetupFrame from firing write-back and keeps
        ' Resize from laying out before setupGrid has placed the grid.
        setupFlag = True
        Call SetupFrame()
        Call moveGrid()
        setupFlag = False

    End Sub

    Public Sub SaveFormPosition()

        ' Bounds are recorded only in the Normal state, so maximized or minimized sizes never
        ' overwrite the restorable position.
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frmYfz_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' Skipped during construction and SetupWindow, when setupGrid may not yet have set the
        ' grid's left position.
        If (setupFlag) Then
            Exit Sub
        End If
        moveGrid()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Call SaveFormPosition()
        Refresh()
    End Sub

    Sub resetModelConfig()

        Dim i As Integer

        ' Clearing under setupFlag unticks every box without rebuilding or sending the option
        ' byte.
        setupFlag = True
        For i = 0 To UBound(myCheckbox)
            myCheckbox(i).Checked = False
        Next i
        setupFlag = False

    End Sub

    Sub SetupFrame()

        Debug.Print("setupFrame modelSpecificSetup " & frmGlobal.engineData.modelSpecificSetup)

        Select Case frmGlobal.engineData.modelConfig
            Case 1
                Me.Text = "YFZ450 Model Configuration"
            Case 2
                Me.Text = "KXF450R Model Configuration"
            Case 3
                Me.Text = "LTR450 Model Configuration"
            Case 4
                Me.Text = "DS450 Model Configuration"
            Case 5
                Me.Text = "YFM700R Model Configuration"
            Case 0
                Me.Text = "Model Configuration Not Specified"
            Case Else
                Me.Text = "Unknown Model Configuration"
        End Select
        Dim i As Integer
        Dim temp As Byte


        myCheckbox(0).Text = "Enable Starter"
        myCheckbox(1).Text = "Enable Clutch/Neutral to Start"
        myCheckbox(2).Text = "Enable Lean Angle Shutoff"
        myCheckbox(3).Text = "Start Fuel Pump with Starter Button"
        myCheckbox(4).Text = "Reverse Speed Limit"
        myCheckbox(5).Text = "Enable Fuel Light"

        myCheckbox(6).Text = ""
        myCheckbox(7).Text = ""


        ' Each box mirrors one bit. With modelSpecificSetup = 5 (binary 101), i = 0 tests 1 and
        ' ticks, i = 1 tests 2 and unticks, and i = 2 tests 4 and ticks. Hidden boxes 6 and 7
        ' still take their bits, so the handler keeps those bits when it rebuilds the byte. 2^i
        ' yields at most 128, which fits a Byte.
        For i = 0 To UBound(myCheckbox)
            temp = 2 ^ i
            If (frmGlobal.engineData.modelSpecificSetup And temp) = temp Then

                myCheckbox(i).Checked = True

            Else

                myCheckbox(i).Checked = False

            End If
            If myCheckbox(i).Text = "" Then
                myCheckbox(i).Visible = False
            Else
                myCheckbox(i).Visible = True
            End If

        Next i

        ' Enabling depends on the model code: code 1 allows every labelled box except box 4, code
        ' 5 allows only box 2, and every other code disables all eight. Their ticks still show the
        ' stored bits.
        Select Case frmGlobal.engineData.modelConfig
            Case 1
                myCheckbox(0).Enabled = True
                myCheckbox(1).Enabled = True
                myCheckbox(2).Enabled = True
                myCheckbox(3).Enabled = True
                myCheckbox(4).Enabled = False
                myCheckbox(5).Enabled = True
                myCheckbox(6).Enabled = False
                myCheckbox(7).Enabled = False
            Case 2
                myCheckbox(0).Enabled = False
                myCheckbox(1).Enabled = False
                myCheckbox(2).Enabled = False
                myCheckbox(3).Enabled = False
                myCheckbox(4).Enabled = False
                myCheckbox(5).Enabled = False
                myCheckbox(6).Enabled = False
                myCheckbox(7).Enabled = False
            Case 5
                myCheckbox(0).Enabled = False
                myCheckbox(1).Enabled = False
                myCheckbox(2).Enabled = True
                myCheckbox(3).Enabled = False
                myCheckbox(4).Enabled = False
                myCheckbox(5).Enabled = False
                myCheckbox(6).Enabled = False
                myCheckbox(7).Enabled = False
            Case Else
                myCheckbox(0).Enabled = False
                myCheckbox(1).Enabled = False
                myCheckbox(2).Enabled = False
                myCheckbox(3).Enabled = False
                myCheckbox(4).Enabled = False
                myCheckbox(5).Enabled = False
                myCheckbox(6).Enabled = False
                myCheckbox(7).Enabled = False
        End Select

        setupGrid()

    End Sub

    Private Sub myCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim i As Integer
        Dim calcDatabyte As Byte

        ' Ignored while setupFlag is set, so programmatic ticking in SetupFrame or
        ' resetModelConfig does not write back.
        If setupFlag = False Then
            calcDatabyte = 0
            ' Rebuilds the whole byte from all boxes; for example, boxes 0 and 3 ticked give 1 + 8
            ' = 9.
            For i = 0 To UBound(myCheckbox)
                If myCheckbox(i).Checked Then
                    calcDatabyte += 2 ^ i
                End If
            Next i
            ' The byte is stored only when it changed, and it is stored before the two calls so
            ' both see the new value.
            If calcDatabyte <> frmGlobal.engineData.modelSpecificSetup Then
                frmGlobal.engineData.modelSpecificSetup = calcDatabyte
                Call frmGlobal.adjustModelSpecificInsAndOuts()
                Call frmEthernet.WriteSetupBlock()
            End If
        End If

    End Sub

    Private Sub setupGrid()

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim n As Integer
        Dim r As Integer
        Dim s As Integer
        Dim t As Integer

        With grid

            .ColumnHeadersVisible = False
            .RowHeadersVisible = False
            .ReadOnly = True
            .Visible = True
            .ColumnCount = 6
            ' Row 0 holds headers and rows 1 to 10 hold pins; the longest column, digital outputs,
            ' needs all ten.
            .RowCount = 11
            .Location = New Point(250, 0)

            'Set the select background color and the grid backgound color to the same value.
            'This way the selected cell does not appear highlighted...you cannot tell what
            'cell is really selected.
            For i = 0 To .RowCount - 1
                For j = 0 To .ColumnCount - 1
                    .Item(j, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(j, i).Style.BackColor = Color.Aquamarine
                    .Item(j, i).Style.SelectionBackColor = Color.Aquamarine
                    .Item(j, i).Style.SelectionForeColor = Color.Black
                Next j
            Next i

            .Item(0, 0).Value = "Digital Outputs"
            .Item(1, 0).Value = "Function"
            .Item(2, 0).Value = "Digital Inputs"
            .Item(3, 0).Value = "Function"
            .Item(4, 0).Value = "Analog Inputs"
            .Item(5, 0).Value = "Function"

            For k = 1 To 10
                .Item(0, k).Value = k
            Next k

            ' Digital inputs number only 1 to 7 and analog inputs 1 to 8, so the rows below those
            ' stay blank in their columns.
            For m = 1 To 7
                .Item(2, m).Value = m
            Next m

            For n = 1 To 8
                .Item(4, n).Value = n
            Next n

            ' Only model codes 1 and 5 get pin labels and notes.
            Select Case frmGlobal.engineData.modelConfig
                Case 1
                    .Item(1, 1).Value = "Starter"
                    .Item(1, 2).Value = "Coolant Light"
                    .Item(1, 3).Value = "Fuel Light"
                    .Item(1, 4).Value = "Engine Light"
                    .Item(1, 5).Value = "IAC Motor"
                    .Item(1, 6).Value = "IAC Motor"
                    .Item(1, 7).Value = "IAC Motor"
                    .Item(1, 8).Value = "IAC Motor"
                    .Item(1, 9).Value = "Fan"
                    .Item(1, 10).Value = "Fuel Pump"

                    .Item(3, 1).Value = "Speed Sensor"
                    .Item(3, 2).Value = "Starter"
                    .Item(3, 3).Value = ""
                    .Item(3, 4).Value = ""
                    .Item(3, 5).Value = ""
                    .Item(3, 6).Value = "Clutch"
                    .Item(3, 7).Value = ""

                    .Item(5, 1).Value = ""
                    .Item(5, 2).Value = ""
                    .Item(5, 3).Value = ""
                    .Item(5, 4).Value = ""
                    .Item(5, 5).Value = "Fuel Sender"
                    .Item(5, 6).Value = ""
                    .Item(5, 7).Value = "Tilt Sensor"
                    .Item(5, 8).Value = ""

                    notes.Text = "Notes: 12-1 crank wheel, TDC Tooth 7, Angle 0"
                Case 5
                    .Item(1, 1).Value = "Reverse Light"
                    .Item(1, 2).Value = "Coolant Light"
                    .Item(1, 3).Value = "Fuel Light"
                    .Item(1, 4).Value = "Engine Light"
                    .Item(1, 5).Value = ""
                    .Item(1, 6).Value = ""
                    .Item(1, 7).Value = ""
                    .Item(1, 8).Value = ""
                    .Item(1, 9).Value = "Fan"
                    .Item(1, 10).Value = "Fuel Pump"

                    .Item(3, 1).Value = "Speed Sensor"
                    .Item(3, 2).Value = "Clutch"
                    .Item(3, 3).Value = ""
                    .Item(3, 4).Value = ""
                    .Item(3, 5).Value = ""
                    .Item(3, 6).Value = "Reverse Switch"
                    .Item(3, 7).Value = ""

                    .Item(5, 1).Value = ""
                    .Item(5, 2).Value = ""
                    .Item(5, 3).Value = ""
                    .Item(5, 4).Value = ""
                    .Item(5, 5).Value = ""
                    .Item(5, 6).Value = ""
                    .Item(5, 7).Value = "Tilt Sensor"
                    .Item(5, 8).Value = "Fuel Level"

                    notes.Text = "Notes: 12-1 crank wheel, TDC Tooth 7, Angle 0"
                ' Other codes blank every function cell and the notes, so labels from an earlier
                ' model do not linger.
                Case Else
                    For r = 1 To 10
                        .Item(1, r).Value = ""
                    Next
                    For s = 1 To 7
                        .Item(3, s).Value = ""
                    Next
                    For t = 1 To 8
                        .Item(5, t).Value = ""
                    Next
                    notes.Text = ""
            End Select
        End With

    End Sub

    Private Sub moveGrid()

        ' The grid fills the width to the right of its left edge, less a 10-pixel margin: with a
        ' client width of 870 and Left = 250 it becomes 610 wide.
        grid.Width = Me.ClientSize.Width - grid.Left - 10

        grid.Height = 250
        ' With the grid at y = 0 and 250 high, the notes label lands at y = 260.
        notes.Location = New Point(0, grid.Bottom + 10)

    End Sub

End Class
