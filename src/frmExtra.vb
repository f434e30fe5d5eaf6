''' <summary>
''' Shows eight editable signed and eight unsigned static values from the shared engine data, plus
''' read-only signed and unsigned dynamic values and a status summary taken from real-time data.
''' SetupWindow restores the saved position and state, builds the controls once through setupFrame,
''' and then copies the static values into the text boxes through loadData. Once setup has run,
''' updateData asks frmEthernet to read extra data and then refreshes the dynamic columns and the
''' summary label. When an edited box loses focus, a changed value is written back to engine data
''' and sent with frmEthernet.WriteExtra. Closing can hide the form instead of disposing it, so it
''' can be shown again later.
''' </summary>
Public Class frmExtra

    ''' <summary>
    ''' Index into frmGlobal.saveWindow; the same number 55 is written to windowWithFocus when the
    ''' form is activated.
    ''' </summary>
    Private windowNumber As Integer
    Private myFrame(3) As MyFrameBox
    Private myTextS_si(7) As MyTextBox
    Private myTextS_ui(7) As MyTextBox
    Private myLabelS_si(7) As Label
    Private myLabelS_ui(7) As Label
    ''' <summary>
    ''' Sixteen labels per dynamic column: indices 0 to 7 are name labels in the left column, and 8
    ''' to 15 are value labels at x=100 on the same rows. For example, label 10 shows element 2 on
    ''' the third row, at y=80.
    ''' </summary>
    Private myLabelD_si(15) As Label
    Private myLabelD_ui(15) As Label
    ''' <summary>
    ''' Stays True until setupFrame has built the controls. It keeps updateData and the LostFocus
    ''' handlers from touching control arrays that are still empty.
    ''' </summary>
    Private setupFlag As Boolean = True

    Public Sub New()
        InitializeComponent()

        windowNumber = 55
        Me.Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        Me.Text = "Extra"
    End Sub

    Public Sub SetupWindow()

        ' This causes the window array save variable structure to be written to the .ini file
        frmGlobal.saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            ' The client area is fixed at 850 by 350, so the saved width and height are not
            ' applied here.
            Me.ClientSize = New Point(850, 350)
        End If

        'This causes one of four override possibilities.
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState

        Me.Visible = True

        ' Controls are created only on the first call; later calls only reload the values.
        If setupFlag = True Then
            setupFrame()
            setupFlag = False
        End If

        ' Runs on every SetupWindow call, so the boxes pick up any engine data changed while the
        ' form was hidden.
        loadData()

    End Sub
    Public Sub setupFrame()

        myFrame(0) = New MyFrameBox
        myFrame(0).Text = "Extra Static Signed "
        Me.Controls.Add(myFrame(0))

        myFrame(1) = New MyFrameBox
        myFrame(1).Text = "Extra Static unSigned "
        Me.Controls.Add(myFrame(1))

        myFrame(2) = New MyFrameBox
        myFrame(2).Text = "Extra Dynamic Signed "
        Me.Controls.Add(myFrame(2))

        myFrame(3) = New MyFrameBox
        myFrame(3).Text = "Extra Dynamic unSigned "
        Me.Controls.Add(myFrame(3))

        ' Four 200-wide frames with 10-pixel gaps end at x=840, which fits inside the 850-wide
        ' client area.
        Me.ClientSize = New Point(850, 350)

        myFrame(0).Location = New Point(10, 10)
        myFrame(0).Size = New Point(200, 260)

        myFrame(1).Location = New Point(myFrame(0).Right + 10, myFrame(0).Top)
        myFrame(1).Size = New Point(200, 260)

        myFrame(2).Location = New Point(myFrame(1).Right + 10, myFrame(0).Top)
        myFrame(2).Size = New Point(200, 260)

        myFrame(3).Location = New Point(myFrame(2).Right + 10, myFrame(0).Top)
        myFrame(3).Size = New Point(200, 260)

        For i = 0 To UBound(myLabelS_si)

            myLabelS_si(i) = New Label
            myLabelS_si(i).Text = "siExtraS[" & i & "]"
            myFrame(0).Controls.Add(myLabelS_si(i))
            myLabelS_si(i).AutoSize = True
            ' Rows are 30 pixels apart, so row 7 sits at y=230, inside the 260-high frame.
            myLabelS_si(i).Location = New Point(10, 20 + 30 * i)

            myTextS_si(i) = New MyTextBox
            myFrame(0).Controls.Add(myTextS_si(i))
            myTextS_si(i).Location = New Point(100, 20 + 30 * i)
            ' The box is limited to the range -32767 to 32767 with no decimals.
            myTextS_si(i).myMaxValue = 32767
            myTextS_si(i).myMinValue = -32767
            myTextS_si(i).myFormat = "F0"
            myTextS_si(i).Text = frmGlobal.engineData.SIextraS(i)
            myTextS_si(i).TextAlign = HorizontalAlignment.Center
            myTextS_si(i).Width = 90
            ' The Tag holds the array index, so one shared LostFocus handler can find which
            ' element was edited.
            myTextS_si(i).Tag = i
            AddHandler myTextS_si(i).LostFocus, AddressOf myTextS_si_lostFocus

        Next i

        For i = 0 To UBound(myLabelS_ui)

            myLabelS_ui(i) = New Label
            myLabelS_ui(i).Text = "uiExtraS[" & i & "]"
            myFrame(1).Controls.Add(myLabelS_ui(i))
            myLabelS_ui(i).AutoSize = True
            myLabelS_ui(i).Location = New Point(10, 20 + 30 * i)

            myTextS_ui(i) = New MyTextBox
            myFrame(1).Controls.Add(myTextS_ui(i))
            myTextS_ui(i).Location = New Point(100, 20 + 30 * i)
            ' The unsigned boxes accept 0 to 65535.
            myTextS_ui(i).myMaxValue = 65535
            myTextS_ui(i).myMinValue = 0
            myTextS_ui(i).myFormat = "F0"
            myTextS_ui(i).Text = frmGlobal.engineData.UIextraS(i)
            myTextS_ui(i).TextAlign = HorizontalAlignment.Center
            myTextS_ui(i).Width = 90
            myTextS_ui(i).Tag = i
            AddHandler myTextS_ui(i).LostFocus, AddressOf myTextS_ui_lostFocus

        Next i

        For i = 0 To UBound(myLabelD_si)

            myLabelD_si(i) = New Label
            myFrame(2).Controls.Add(myLabelD_si(i))
            myLabelD_si(i).AutoSize = True
            If i < 8 Then
                myLabelD_si(i).Location = New Point(10, 20 + 30 * i)
                myLabelD_si(i).Text = "siExtraD[" & i & "]"
            Else
                ' Value labels get no text here; updateData fills them once setup is done.
                myLabelD_si(i).Location = New Point(100, 20 + 30 * (i - 8))
            End If

        Next i

        For i = 0 To UBound(myLabelD_ui)

            myLabelD_ui(i) = New Label
            myFrame(3).Controls.Add(myLabelD_ui(i))
            myLabelD_ui(i).AutoSize = True
            If i < 8 Then
                myLabelD_ui(i).Location = New Point(10, 20 + 30 * i)
                myLabelD_ui(i).Text = "uiExtraD[" & i & "]"
            Else
                myLabelD_ui(i).Location = New Point(100, 20 + 30 * (i - 8))
            End If

        Next i

        ' Places the summary label below the frames: frame bottom 270 plus 10 gives y=280.
        Label1.Location = New Point(10, myFrame(0).Bottom + 10)

    End Sub
    Public Sub loadData()


        ' Uses the bound of the unsigned array for both arrays, which works because both hold
        ' eight boxes.
        For i = 0 To UBound(myTextS_ui)
            myTextS_ui(i).Text = frmGlobal.engineData.UIextraS(i)
            myTextS_si(i).Text = frmGlobal.engineData.SIextraS(i)
        Next i

    End Sub
    Public Sub updateData()

        If setupFlag = False Then
            ' Called before the labels are filled from frmGlobal.realTimeData.
            frmEthernet.ReadExtraData()

            For i = 8 To 15
                ' Value label i shows element i-8, so labels 8 to 15 map to elements 0 to 7.
                myLabelD_ui(i).Text = frmGlobal.realTimeData.UIextraD((i - 8)).ToString("F0")
                myLabelD_si(i).Text = frmGlobal.realTimeData.SIextraD((i - 8)).ToString("F0")
            Next i

            Dim count As Integer = 0
            If frmGlobal.ecuOnline = True Then
                ' count ends as 1 only when the ECU is online and the valid-config bit is clear;
                ' otherwise it stays 0.
                If (frmGlobal.realTimeData.p2SystemStatus And frmGlobal.P2_SYSTEM_STATUS_VALID_CONFIG_BIT) = 0 Then count = count + 1
            End If

            ' X totals every element of the five fault-counter arrays into one number for the
            ' summary.
            Dim X As Integer = 0
            For i = 0 To UBound(frmGlobal.engineData.digitalOutputOverCurrentCounter)
                X = X + frmGlobal.engineData.digitalOutputOverCurrentCounter(i)
            Next i
            For i = 0 To UBound(frmGlobal.engineData.sensorOutOfRangeCounters)
                X = X + frmGlobal.engineData.sensorOutOfRangeCounters(i)
            Next i
            For i = 0 To UBound(frmGlobal.engineData.injectorOverCurrentCounter)
                X = X + frmGlobal.engineData.injectorOverCurrentCounter(i)
            Next i
            For i = 0 To UBound(frmGlobal.engineData.coilOverCurrentCounter)
                X = X + frmGlobal.engineData.coilOverCurrentCounter(i)
            Next i
            For i = 0 To UBound(frmGlobal.engineData.coilInjectorClippedCounter)
                X = X + frmGlobal.engineData.coilInjectorClippedCounter(i)
            Next i

            Dim str As String = "Count " & count & " X " & X _
                & " High " & frmGlobal.hex1(frmGlobal.realTimeData.sensorHighStatusLatched) _
                & " Low " & frmGlobal.hex1(frmGlobal.realTimeData.sensorLowStatusLatched) & vbCrLf
            str = str & "Inj " & frmGlobal.hex1(frmGlobal.realTimeData.p2InjectorStatus) _
                & " Coil " & frmGlobal.hex1(frmGlobal.realTimeData.p2CoilStatus) & vbCrLf

            ' Enable2 is printed before Enable1 with no separator, so the two hex strings read as
            ' one value.
            str = str & "OutEnable " & frmGlobal.hex1(frmGlobal.realTimeData.digitalOutputEnable2) & frmGlobal.hex1(frmGlobal.realTimeData.digitalOutputEnable1)
            Label1.Text = str
        End If

    End Sub
    Private Sub myTextS_si_lostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then

            Dim i As Integer = CInt(CType(sender, MyTextBox).Tag)

            ' this calls the textbox validation script to insure that the value input
            'is of proper type and range
            Dim Y As Single = System.Convert.ToSingle(myTextS_si(i).SingleValue)
            ' CShort rounds to the nearest even value on a tie, so 12.5 becomes 12 and 13.5
            ' becomes 14.
            Dim X As Short = CShort(Y)

            ' Writes and sends only when the value differs, so tabbing through unchanged boxes
            ' causes no network traffic.
            If X <> frmGlobal.engineData.SIextraS(i) Then
                frmGlobal.engineData.SIextraS(i) = X
                frmEthernet.WriteExtra()
            End If

        End If

    End Sub
    Private Sub myTextS_ui_lostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then

            Dim i As Integer = CInt(CType(sender, MyTextBox).Tag)

            ' this calls the textbox validation script to insure that the value input
            'is of proper type and range
            Dim Y As Single = System.Convert.ToSingle(myTextS_ui(i).SingleValue)
            ' CUShort rounds the same way as CShort, and the result is compared against the
            ' unsigned engine data array.
            Dim X As UShort = CUShort(Y)

            If X <> frmGlobal.engineData.UIextraS(i) Then
                frmGlobal.engineData.UIextraS(i) = X
                frmEthernet.WriteExtra()
            End If

        End If

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        frmGlobal.windowWithFocus = 55 ' brings this thread into view when animation forms start

    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        frmGlobal.windowWithFocus = 0 ' Turns of animation threads

    End Sub
    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' setting save form infomration
        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a close by the user marks the window as not open. Other close reasons leave
            ' open set to True, which SetupWindow set earlier.
            frmGlobal.saveWindow(windowNumber).open = False
        End If

        ' save perspective of window
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState

        If frmGlobal.overrideDisposeFlag = True Then ' when sub form is closing, this is not set.
            e.Cancel = True         ' tells windows not to dispose of the window
            Me.Visible = False      ' sets invisible so that is can be brought back using showform.
        End If

    End Sub
    Public Sub SaveFormPosition()

        ' Bounds are saved only in the Normal state, so minimizing or maximizing does not
        ' overwrite the restore position.
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height

        End If

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' Saves the bounds once a move or resize finishes, not on every intermediate step.
        SaveFormPosition()
        Me.Refresh()
    End Sub


End Class
