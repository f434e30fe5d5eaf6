' Implements a tuning window with two horizontal track bars: fuel compensation in tenths of a
' percent (500 to 1500, default 1000) and ignition compensation in tenths of a degree (-300 to
' 300, default 0). Every value change copies both values into frmGlobal.sliderFuelComp and
' sliderIgnitionComp and, once setup has finished, sends them with frmEthernet.WriteSliderComp.
' Four "Apply To" buttons fold the current value into the fuel or ignition table in
' frmGlobal.arrayData, either the whole table or the block bounded by frmGlobal.realTimeData
' lookup indexes. They then write that range out, reload the matching grid window if it is
' visible, and move the slider back to its default. The controls are built in code by the first
' SetupWindow call, and the window's geometry and state persist in
' frmGlobal.saveWindow(windowNumber).
Option Explicit On

Public Class frmSlider
    Private windowNumber As Integer
    ''' <summary>
    ''' Stays True until SetupFrame has built the controls; while True, Resize skips layout because
    ''' the controls are still Nothing, and updateForm sends nothing.
    ''' </summary>
    Private setupFlag As Boolean = True
    ''' <summary>
    ''' Index 0 is the fuel bar and index 1 the ignition bar; a bound of 1 gives two elements, and
    ''' scaleButton's bound of 3 gives four buttons.
    ''' </summary>
    Dim myTrackBar(1) As TrackBar
    Dim myTrackBarLabel(1) As Label
    Dim myLabel As Label
    Dim myButton As Button
    Dim scaleButton(3) As Button
    Dim scaleFrame As MyFrameBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        windowNumber = frmGlobal.eWindow.sliderNum
        Me.Text = "Tuning Slider"
        ' 1000 means 100.0% fuel and 0 means 0.0 degrees, matching the track bar defaults.
        frmGlobal.sliderFuelComp = 1000
        frmGlobal.sliderIgnitionComp = 0
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub frmActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = frmGlobal.eWindow.sliderNum
    End Sub

    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = frmGlobal.eWindow.nothing
    End Sub

    ''' <summary>
    ''' Setting Value raises ValueChanged only when the value really changes, so the globals are set
    ''' and sent explicitly as well; this sends the defaults even when both bars already sat at
    ''' them.
    ''' </summary>
    Public Sub resetData()
        myTrackBar(1).Value = 0
        myTrackBar(0).Value = 1000

        frmGlobal.sliderFuelComp = 1000
        frmGlobal.sliderIgnitionComp = 0
        frmEthernet.WriteSliderComp()
    End Sub

    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Ref: System.Windows.Forms.CloseReason
        ' The track bars exist once SetupWindow has run.
        If myTrackBar(0) IsNot Nothing Then resetData()

        ' Only a user close marks the window as closed in the saved state; other close reasons
        ' leave the open flag as it was.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If

        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        ' ask global if the form can be unloaded (disposed)
        ' if no, then just hide
        If frmGlobal.overrideDisposeFlag Then
            ' Cancelling and hiding keeps this instance and its controls, so a later SetupWindow
            ' finds setupFlag False and reuses them.
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Public Sub SetupWindow()
        Dim i As Integer

        frmGlobal.saveWindow(windowNumber).open = True


        ' first deal with top, left, height and width of window
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If

        ' now setup min/max normal state
        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)

        ' show the window
        Me.Visible = True

        ' do initial setup
        If setupFlag Then
            ' Later calls, after the form was hidden rather than disposed, skip building the
            ' controls again.
            SetupFrame()
        End If

    End Sub
    Public Sub SaveFormPosition()
        Dim i As Integer

        ' Bounds of a minimized or maximized window are not stored, so the saved values keep the
        ' last normal layout.
        If (Me.WindowState = FormWindowState.Normal) Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmSlider_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Not setupFlag Then
            moveFrame()
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' save state info for this form
        SaveFormPosition()
        ' force a repaint
        Me.Refresh()

    End Sub
    Private Sub SetupFrame()
        Dim lbl As Label
        Dim i As Integer
        Dim b As Button

        Me.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        Me.Visible = True

        ' track bars
        For i = 0 To UBound(myTrackBar)
            ' track bar
            myTrackBar(i) = New TrackBar
            ' Each bar's Tag holds its array index.
            Me.Controls.Add(myTrackBar(i))
            With myTrackBar(i)
                .Orientation = System.Windows.Forms.Orientation.Horizontal
                .TickStyle = TickStyle.Both
                .Value = 0
                .Tag = i
                .SmallChange = 1
                .LargeChange = 10
                .Font = New Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
            End With

            ' track bar label
            myTrackBarLabel(i) = New Label
            Me.Controls.Add(myTrackBarLabel(i))
            With myTrackBarLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
            End With

            ' add handler for change in scroll
            AddHandler myTrackBar(i).ValueChanged, AddressOf myTrackBarValueChanged
        Next

        ' label
        myLabel = New Label
        Me.Controls.Add(myLabel)
        With myLabel
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With

        ' reset button
        myButton = New Button
        Me.Controls.Add(myButton)
        With myButton
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "Reset"
        End With
        AddHandler myButton.Click, AddressOf myButtonClick

        ' Raising Minimum to 500 pushes Value from 0 up to 500 before it is set to 1000; each step
        ' runs updateForm and leaves the AutoSize labels with text, so moveFrame can centre them
        ' by width.
        myTrackBar(0).Minimum = 500
        myTrackBar(0).Maximum = 1500
        myTrackBar(0).Value = 1000
        myTrackBar(0).TickFrequency = 10
        myTrackBar(1).Minimum = -300
        myTrackBar(1).Maximum = 300
        myTrackBar(1).Value = 0
        myTrackBar(1).TickFrequency = 10

        scaleFrame = New MyFrameBox
        Me.Controls.Add(scaleFrame)
        With scaleFrame
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "Apply To"
        End With

        For i = 0 To UBound(scaleButton)
            scaleButton(i) = New Button
            ' The scale buttons are children of scaleFrame, so their locations are measured inside
            ' the frame.
            scaleFrame.Controls.Add(scaleButton(i))
            With scaleButton(i)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Tag = i
            End With
            AddHandler scaleButton(i).Click, AddressOf scaleButtonClick
        Next

        scaleButton(0).Text = "Red Block"
        scaleButton(1).Text = "Full Table"
        scaleButton(2).Text = "Red Block"
        scaleButton(3).Text = "Full Table"

        ' Cleared before moveFrame runs, so later Resize events lay the form out and value changes
        ' are sent.
        setupFlag = False

        If frmGlobal.ignitionOnlyFlag Then
            ' In ignition-only mode the fuel bar and label are hidden but still exist and are
            ' still positioned by moveFrame.
            myTrackBarLabel(0).Visible = False
            myTrackBar(0).Visible = False

            myLabel.Text = "This value is NOT saved. When this window is closed it is reset to 0" & frmGlobal.myDegChar & "." _
                       & vbCrLf & "(Positive Degrees Advance Timing)."
        Else
            Me.myTrackBarLabel(0).Visible = True
            myTrackBar(0).Visible = True

            myLabel.Text = "These values are NOT saved. When this window is closed they reset to 100% and 0" & frmGlobal.myDegChar & "." _
                      & vbCrLf & "(Positive Degrees Advance Timing)."

        End If
        moveFrame()

    End Sub

    ''' <summary>
    ''' Stacks the controls top to bottom, each one placed from the Bottom of the one above it. For
    ''' a client width of 500, the scale frame sits at x 390 and each track bar is 380 wide, ending
    ''' 10 pixels short of the frame.
    ''' </summary>
    Private Sub moveFrame()
        Dim midForm As Single
        Dim locX As Integer

        midForm = CSng((Me.ClientSize.Width / 2.0))

        ' Centres the label on the form: a 200-wide label on a 500-wide client area goes to x 150.
        myTrackBarLabel(0).Location = New Point(CInt(midForm - (myTrackBarLabel(0).Width / 2.0)), 20)
        myTrackBar(0).Location = New Point(10, myTrackBarLabel(0).Bottom + 10)

        myTrackBarLabel(1).Location = New Point(CInt(midForm - (myTrackBarLabel(1).Width / 2.0)), myTrackBar(0).Bottom + 20)
        myTrackBar(1).Location = New Point(10, myTrackBarLabel(1).Bottom + 10)

        myButton.Location = New Point(10, myTrackBar(1).Bottom + 20)
        myLabel.Location = New Point(myButton.Right + 10, myTrackBar(1).Bottom + 20)

        scaleFrame.Width = 100
        scaleFrame.Height = 190
        scaleFrame.Location = New Point(CInt(Me.ClientSize.Width - scaleFrame.Width - 10), 10)

        ' Each pair of buttons straddles the Top of its bar by 0.75 of a button height. For a
        ' height of 24 the offset is 18, so the buttons sit at Top-18 and Top+18, 36 apart, with
        ' 12 pixels between them.
        locX = CInt(scaleButton(0).Height * 0.75)
        scaleButton(0).Location = New Point(10, myTrackBar(0).Top - locX)
        scaleButton(1).Location = New Point(10, myTrackBar(0).Top + locX)
        scaleButton(2).Location = New Point(10, myTrackBar(1).Top - locX)
        scaleButton(3).Location = New Point(10, myTrackBar(1).Top + locX)

        myTrackBar(0).Width = CInt(Me.ClientSize.Width - 20 - scaleFrame.Width)
        myTrackBar(1).Width = CInt(Me.ClientSize.Width - 20 - scaleFrame.Width)

    End Sub

    Private Sub updateForm()
        ' Both ranges fit in a Short.
        frmGlobal.sliderFuelComp = CType(myTrackBar(0).Value, Short)
        frmGlobal.sliderIgnitionComp = CType(myTrackBar(1).Value, Short)

        ' 1000 shows as "100.0 %", and an ignition value of -25 shows as "-2.5" followed by the
        ' degree character.
        myTrackBarLabel(0).Text = "Fuel Compensation: " & (myTrackBar(0).Value / 10.0).ToString("F1") & " %"

        myTrackBarLabel(1).Text = "Ignition Compensation: " & (myTrackBar(1).Value / 10.0).ToString("F1") _
            & frmGlobal.myDegChar & " "


        If Not setupFlag Then
            ' frmEthernet.WriteSliderComp sends the two globals set above, which makes the change
            ' live.
            frmEthernet.WriteSliderComp()
        End If
    End Sub

    Private Sub myTrackBarValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim idx As String

        ' Relies on each bar's Tag being set in SetupFrame.
        idx = CType(CType(sender, TrackBar).Tag, String)

        updateForm()

    End Sub

    Private Sub myButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Each change raises ValueChanged, which updates the globals and sends them; if both bars
        ' are already at their defaults, nothing is sent.
        myTrackBar(0).Value = 1000
        myTrackBar(1).Value = 0
    End Sub

    Private Sub scaleButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Tags 0 and 1 scale the fuel table, and tags 2 and 3 shift the ignition table; the even
        ' tags use the lookup block and the odd tags use the whole table.
        Select Case CInt(CType(sender, Button).Tag)
            Case 0
                applyFuelFactor(True)
            Case 1
                applyFuelFactor(False)
            Case 2
                applyIgnitionFactor(True)
            Case 3
                applyIgnitionFactor(False)
            Case Else
                MsgBox("Error")
        End Select
        Dim i As Integer

    End Sub

    Private Sub applyFuelFactor(ByVal redBlockFlag As Boolean)
        Dim rpm1Idx As Integer
        Dim rpm2Idx As Integer
        Dim load1Idx As Integer
        Dim load2Idx As Integer
        Dim factor As Single
        Dim rc As Boolean
        Dim newVal As Single
        Dim rpmIdx As Integer
        Dim loadIdx As Integer

        ' A slider value of 1000 gives a factor of 1.0 and 1100 gives 1.1, so a cell of 2.0
        ' becomes 2.2 before conversion.
        factor = CSng(myTrackBar(0).Value / 1000.0)

        ' determine cell indexes to apply scale factor to
        If Not redBlockFlag Then
            load1Idx = LBound(frmGlobal.arrayData.fuel.cal, 2)
            load2Idx = UBound(frmGlobal.arrayData.fuel.cal, 2)
            rpm1Idx = LBound(frmGlobal.arrayData.fuel.cal, 1)
            rpm2Idx = UBound(frmGlobal.arrayData.fuel.cal, 1)

        Else
            ' Bounds come from the fuel lookup indexes in realTimeData, and both loops below are
            ' inclusive of them. If a first index exceeds its second, no cell changes, but the
            ' write below still runs.
            load1Idx = frmGlobal.realTimeData.lookupLoad1Fuel
            load2Idx = frmGlobal.realTimeData.lookupLoad2Fuel
            rpm1Idx = frmGlobal.realTimeData.lookupRpm1Fuel
            rpm2Idx = frmGlobal.realTimeData.lookupRpm2Fuel

        End If
        For rpmIdx = rpm1Idx To rpm2Idx
            For loadIdx = load1Idx To load2Idx
                newVal = frmGlobal.arrayData.fuel.cal(rpmIdx, loadIdx) * factor
                ' Scaled cells are stored through a round trip to ECU units.
                AdjustFuelArray(newVal, rpmIdx, loadIdx)
            Next
        Next

        ' send to belleto box
        rc = frmEthernet.WriteFuelArray(load1Idx, load2Idx, rpm1Idx, rpm2Idx)

        ' redraw
        If frmMain.frmFuelGrid.Visible Then
            frmMain.frmFuelGrid.LoadData()
        End If

        ' reset scroll bar to always return to default
        myTrackBar(0).Value = 1000

    End Sub

    ''' <summary>
    ''' Converts the value to ECU units and back, then stores both forms, so cal always holds
    ''' exactly what raw encodes. col is the rpm index and row the load index, as the caller passes
    ''' them.
    ''' </summary>
    Private Function AdjustFuelArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        Dim tmpD As Single
        Dim tmpByte As Byte

        tmpByte = frmGlobal.FuelTimeToEcuUnits(value)
        tmpD = frmGlobal.EcuUnitsToFuelTime(tmpByte)

        frmGlobal.arrayData.fuel.raw(col, row) = tmpByte
        frmGlobal.arrayData.fuel.cal(col, row) = tmpD
        Return tmpD
    End Function

    Private Sub applyIgnitionFactor(ByVal redBlockFlag As Boolean)
        Dim rpm1Idx As Integer
        Dim rpm2Idx As Integer
        Dim load1Idx As Integer
        Dim load2Idx As Integer
        Dim factor As Single
        Dim rc As Boolean
        Dim newVal As Single
        Dim rpmIdx As Integer
        Dim loadIdx As Integer
        Dim str As String

        ' Debug-prints the slider value and the first table cell before the offset is applied.
        str = "value " & myTrackBar(1).Value & " " & frmGlobal.arrayData.ignition.cal(0, 0)
        Debug.Print(str)
        ' Ignition is shifted by a fixed amount rather than scaled: -25 gives -2.5 degrees, which
        ' is added to every cell in the range.
        factor = CSng(myTrackBar(1).Value / 10.0)

        ' determine cell indexes to apply scale factor to
        If Not redBlockFlag Then
            load1Idx = LBound(frmGlobal.arrayData.ignition.cal, 2)
            load2Idx = UBound(frmGlobal.arrayData.ignition.cal, 2)
            rpm1Idx = LBound(frmGlobal.arrayData.ignition.cal, 1)
            rpm2Idx = UBound(frmGlobal.arrayData.ignition.cal, 1)

        Else
            ' Uses the plain lookup indexes from realTimeData, not the fuel-specific ones used for
            ' the fuel table.
            load1Idx = frmGlobal.realTimeData.lookupLoad1
            load2Idx = frmGlobal.realTimeData.lookupLoad2
            rpm1Idx = frmGlobal.realTimeData.lookupRpm1
            rpm2Idx = frmGlobal.realTimeData.lookupRpm2

        End If
        For rpmIdx = rpm1Idx To rpm2Idx
            For loadIdx = load1Idx To load2Idx
                newVal = frmGlobal.arrayData.ignition.cal(rpmIdx, loadIdx) + factor
                AdjustIgnitionArray(newVal, rpmIdx, loadIdx)
            Next
        Next

        ' send to belleto box
        rc = frmEthernet.WriteIgnitionArray(load1Idx, load2Idx, rpm1Idx, rpm2Idx)

        ' redraw
        If frmMain.frmIgnitionGrid.Visible Then
            frmMain.frmIgnitionGrid.LoadData()
        End If

        ' reset scroll bar to always return to default
        myTrackBar(1).Value = 0

    End Sub

    ''' <summary>
    ''' Mirrors AdjustFuelArray for ignition: it stores the angle after a round trip through ECU
    ''' units, so raw and cal agree.
    ''' </summary>
    Private Function AdjustIgnitionArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        Dim tmpD As Single
        Dim tmpByte As Byte

        tmpByte = frmGlobal.IgnitionAngleToEcuUnits(value)
        tmpD = frmGlobal.EcuUnitsToIgnitionAngle(tmpByte)

        frmGlobal.arrayData.ignition.raw(col, row) = tmpByte
        frmGlobal.arrayData.ignition.cal(col, row) = tmpD
        Return tmpD
    End Function


End Class
