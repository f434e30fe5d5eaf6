''' <summary>
''' Presents a form for adjusting the ECU's basic mode: six vertical trackbars set fuel offsets
''' (percent) and ignition offsets (degrees) for three RPM bands, a seventh sets an idle RPM adder,
''' and a button leaves basic mode for the advanced features. SetupWindow is the entry point; on its
''' first call it builds every control in code through SetupFrame, then loadData copies values from
''' frmGlobal.engineData into the controls, and updateValues and updateIdleValue place the value
''' labels. The trackbar and checkbox handlers write each change back to frmGlobal.engineData and
''' call frmEthernet.WriteBasicMode to send it. setupFlag is shared state: it stays true until the
''' first SetupWindow finishes, which keeps the controls from being built twice and keeps the
''' checkbox and button handlers inactive during that first load.
''' </summary>
Public Class frmBasic

#Region " Members "

    ''' <summary>
    ''' Slot of this form in saveWindow and the value put in frmGlobal.windowWithFocus; the
    ''' constructor fixes it at 36.
    ''' </summary>
    Private windowNumber As Integer
    Private setupFlag As Boolean

    Private myFrame(2) As MyFrameBox
    ''' <summary>
    ''' Indexes 0 to 2 are the fuel bands and 3 to 5 the ignition bands, in Low, Med, High order,
    ''' for both the frames and the trackbars and labels below.
    ''' </summary>
    Private myTrackBarFrame(5) As MyFrameBox

    Private myTrackBar(5) As TrackBar
    Private myTrackBarLabel(5) As Label

    Private myCheckBox As CheckBox
    Private myButton As Button
    Private myLabel(2) As Label
    Private myHelpButton As Button

    Private myIdleTrackBar As TrackBar
    Private myIdleTrackBarLabel As Label

    ''' <summary>
    ''' Set by loadData when the stored password differs from the default of eight spaces;
    ''' checkPassword asks for a password only when this is set.
    ''' </summary>
    Private passwordRequiredFlag As Boolean

#End Region ' Members

#Region " Constructor / Form Load / Form Closing "

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.windowNumber = 36
        Me.setupFlag = True

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Uses the same number as windowNumber; Deactivate resets it to 0.
        frmGlobal.windowWithFocus = 36
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only a user close marks the window as closed in saveWindow, so a window closed for
        ' another reason stays marked open; the window state is saved in every case.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(Me.windowNumber).open = False
        End If
        saveWindow(Me.windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' its controls survive and a later SetupWindow reuses them with setupFlag false.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

#End Region ' Constructor / Form Load / Form Closing

#Region " Setup Form / Form Position "

    Public Sub SetupWindow()

        saveWindow(Me.windowNumber).open = True
        ' Position and size are restored only in the normal state; a minimized or maximized form
        ' takes the saved state instead.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(Me.windowNumber).top
            Me.Left = saveWindow(Me.windowNumber).left
            Me.ClientSize = New Point(650, 455)
        End If
        Me.WindowState = saveWindow(Me.windowNumber).windowState
        Me.Visible = True
        Me.Text = "Basic Mode Configuration"

        If Me.setupFlag Then
            SetupFrame()
        End If

        ' enable basic mode
        If frmGlobal.engineData.basicModeEnable = 0 Then
            frmGlobal.engineData.basicModeEnable = 1
            frmEthernet.WriteBasicMode()
        End If

        ' loadData must run after SetupFrame because it writes into the controls SetupFrame
        ' creates.
        loadData()
        For i As Integer = 0 To 5
            updateValues(i)
        Next
        updateIdleValue()

        frmMain.SetupBasicMode(True)
        Me.setupFlag = False

    End Sub

    ''' <summary>
    ''' Bounds are saved only in the normal state, so a minimized or maximized size never overwrites
    ''' the restore position; called after each user resize.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(Me.windowNumber).top = Me.Top
            saveWindow(Me.windowNumber).left = Me.Left
            saveWindow(Me.windowNumber).width = Me.Width
            saveWindow(Me.windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Call SaveFormPosition()
        Me.Refresh()
    End Sub

#End Region ' Setup Form / Form Position

#Region " Setup Frame for Display "

    ''' <summary>
    ''' Frame 0 (fuel) sits above frame 1 (ignition), both 500 by 180, and frame 2 (idle) sits to
    ''' their right spanning both. Example: frame 1 top is 40 + 180 + 10 = 230, its bottom 410, so
    ''' frame 2 is 410 - 40 = 370 tall.
    ''' </summary>
    Private Sub SetupFrame()
        Dim top As Single
        Dim height As Single
        Dim i As Integer

        For i = 0 To UBound(myFrame)
            myFrame(i) = New MyFrameBox
            Me.Controls.Add(myFrame(i))
        Next

        myFrame(0).Text = "Fuel Adjustments"
        myFrame(1).Text = "Ignition Adjustments"
        myFrame(2).Text = "Idle Adjustments"

        myFrame(0).Location = New Point(10, 40)
        myFrame(0).Size = New Point(500, 180)

        top = myFrame(0).Top + myFrame(0).Height + 10
        myFrame(1).Location = New Point(10, top)
        myFrame(1).Size = New Point(500, 180)

        myFrame(2).Location = New Point(myFrame(0).Right + 10, myFrame(0).Top)
        height = myFrame(1).Bottom - myFrame(0).Top
        myFrame(2).Size = New Point(120, height)

        For i = 0 To 2
            myTrackBarFrame(i) = New MyFrameBox
            myFrame(0).Controls.Add(myTrackBarFrame(i))
            ' Sub-frames are 120 wide at a 130 pitch, so their left edges fall at 10, 140 and 270.
            myTrackBarFrame(i).Location = New Point(10 + (i * 130), 20)
            myTrackBarFrame(i).Size = New Point(120, 150)
        Next

        myTrackBarFrame(0).Text = "Low (RPM < 4000)"
        myTrackBarFrame(1).Text = "Med"
        myTrackBarFrame(2).Text = "High (RPM > 7000)"

        For i = 3 To 5
            myTrackBarFrame(i) = New MyFrameBox
            myFrame(1).Controls.Add(myTrackBarFrame(i))
            myTrackBarFrame(i).Location = New Point(10 + ((i - 3) * 130), 20)
            myTrackBarFrame(i).Size = New Point(120, 150)
        Next

        myTrackBarFrame(3).Text = "Low (RPM < 4000)"
        myTrackBarFrame(4).Text = "Med"
        myTrackBarFrame(5).Text = "High (RPM > 7000)"

        For i = 0 To 5
            myTrackBar(i) = New TrackBar
            myTrackBarFrame(i).Controls.Add(myTrackBar(i))
            myTrackBar(i).Orientation = Orientation.Vertical
            myTrackBar(i).Location = New Point(10, 20)

            ' Fuel bands range -20 to 20 and ignition bands -10 to 10 in display units; the stored
            ' value is ten times the trackbar value, so fuel at 20 stores 200.
            If i < 3 Then
                myTrackBar(i).Minimum = -20
                myTrackBar(i).Maximum = 20
                myTrackBar(i).TickFrequency = 4
            Else
                myTrackBar(i).Minimum = -10
                myTrackBar(i).Maximum = 10
                myTrackBar(i).TickFrequency = 2
            End If

            myTrackBar(i).SmallChange = 1
            myTrackBar(i).LargeChange = 1
            myTrackBar(i).TickStyle = TickStyle.Both
            myTrackBar(i).Value = 0
            ' myTrackBarValueChanged reads this Tag back to pick the array and slot.
            myTrackBar(i).Tag = i
            AddHandler myTrackBar(i).ValueChanged, AddressOf myTrackBarValueChanged

            myTrackBarLabel(i) = New Label
            myTrackBarFrame(i).Controls.Add(myTrackBarLabel(i))
            myTrackBarLabel(i).AutoSize = True

            If i < 3 Then
                myTrackBarLabel(i).Text = myTrackBar(i).Value.ToString("F0") & " %"
            Else
                myTrackBarLabel(i).Text = myTrackBar(i).Value.ToString("F0") & " " & frmGlobal.myDegChar
            End If

            myTrackBarLabel(i).Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize10), FontStyle.Regular)
            myTrackBarLabel(i).TextAlign = ContentAlignment.MiddleLeft
        Next

        myIdleTrackBar = New TrackBar
        myFrame(2).Controls.Add(myIdleTrackBar)
        myIdleTrackBar.Orientation = Orientation.Vertical
        myIdleTrackBar.Location = New Point(10, 20)
        ' Leaves 20 pixels above and below the bar inside the idle frame; with a frame height of
        ' 370 the bar is 330 tall.
        myIdleTrackBar.Height = myFrame(2).Height - 40
        myIdleTrackBar.Minimum = -2000
        myIdleTrackBar.Maximum = 2000
        myIdleTrackBar.TickFrequency = 100

        myIdleTrackBar.SmallChange = 1
        myIdleTrackBar.LargeChange = 1
        myIdleTrackBar.TickStyle = TickStyle.Both
        ' The value is set before the handler is attached, so this load sends nothing to the ECU;
        ' a stored value outside -2000 to 2000 makes TrackBar raise ArgumentOutOfRangeException.
        myIdleTrackBar.Value = frmGlobal.engineData.basicModeIdleRpmAdder
        AddHandler myIdleTrackBar.ValueChanged, AddressOf myIdleTrackBarValueChanged

        myIdleTrackBarLabel = New Label
        myFrame(2).Controls.Add(myIdleTrackBarLabel)
        myIdleTrackBarLabel.AutoSize = True
        ' updateIdleValue replaces this text and also positions the label.
        myIdleTrackBarLabel.Text = myIdleTrackBar.Value.ToString("F0") & vbCrLf & "Rpm Bump"
        myIdleTrackBarLabel.Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize10), FontStyle.Regular)
        myIdleTrackBarLabel.TextAlign = ContentAlignment.MiddleLeft

        myCheckBox = New CheckBox
        Me.Controls.Add(myCheckBox)
        myCheckBox.Text = "Enable Higher Rev Limit"
        myCheckBox.Location = New Point(10, 10)
        myCheckBox.AutoSize = True
        myCheckBox.Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        AddHandler myCheckBox.CheckedChanged, AddressOf myCheckBoxCheckedChanged
        myCheckBox.Visible = False

        myButton = New Button
        Me.Controls.Add(myButton)
        myButton.AutoSize = True
        myButton.Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        AddHandler myButton.Click, AddressOf myButtonClick
        ' The advanced-features button sits 10 pixels below the ignition frame; loadData sets its
        ' text.
        top = myFrame(1).Top + myFrame(1).Height + 10
        myButton.Location = New Point(10, top)

        For i = 0 To 2
            myLabel(i) = New Label
            myLabel(i).Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize12), FontStyle.Regular)
            myLabel(i).AutoSize = True
        Next

        ' myLabel(0) shows live RPM beside the checkbox, while myLabel(1) and myLabel(2) show the
        ' live fuel and ignition factors to the right of the third sub-frame in their frames;
        ' updateRpm fills all three.
        Me.Controls.Add(myLabel(0))
        myFrame(0).Controls.Add(myLabel(1))

        Dim left As Single = myCheckBox.Left + myCheckBox.Width + 30
        Dim top1 As Single = myCheckBox.Top
        myLabel(0).Location = New Point(left, top1)

        myFrame(1).Controls.Add(myLabel(2))

        left = myTrackBarFrame(2).Left + myTrackBarFrame(2).Width + 10
        top1 = myTrackBarFrame(2).Top
        myLabel(1).Location = New Point(left, top1)
        myLabel(2).Location = New Point(left, top1)

        myHelpButton = New Button
        Me.Controls.Add(myHelpButton)
        myHelpButton.AutoSize = True
        myHelpButton.Font = New System.Drawing.Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        AddHandler myHelpButton.Click, AddressOf myHelpButtonClick
        myHelpButton.Text = "Help"
        myHelpButton.Location = New Point(Me.ClientSize.Width - myHelpButton.Width - 10, 10)
        myHelpButton.Visible = False

        Call updateRpm()

    End Sub

    ''' <summary>
    ''' Stored fuel and ignition values are divided by ten with integer division, which truncates
    ''' toward zero, so a stored 75 shows as 7 and -75 as -7. Setting each trackbar raises its
    ''' ValueChanged handler, which sends to the ECU only when ten times the trackbar value differs
    ''' from the stored value.
    ''' </summary>
    Public Sub loadData()
        Dim array() As Byte

        ' Any nonzero rev limit bump counts as checked; during the first setup the checkbox
        ' handler ignores this change because setupFlag is still true.
        If frmGlobal.engineData.basicModeRevLimitBump = 0 Then
            myCheckBox.Checked = False
        Else
            myCheckBox.Checked = True
        End If

        myTrackBar(0).Value = frmGlobal.engineData.basicModeFuelArray(0) \ 10
        myTrackBar(1).Value = frmGlobal.engineData.basicModeFuelArray(1) \ 10
        myTrackBar(2).Value = frmGlobal.engineData.basicModeFuelArray(2) \ 10
        myTrackBar(3).Value = frmGlobal.engineData.basicModeIgnitionArray(0) \ 10
        myTrackBar(4).Value = frmGlobal.engineData.basicModeIgnitionArray(1) \ 10
        myTrackBar(5).Value = frmGlobal.engineData.basicModeIgnitionArray(2) \ 10

        Me.passwordRequiredFlag = False

        ' check to see if password is the default or user supplied
        Dim s As String = Space(8)
        ' Unicode encoding gives two bytes per character, so eight spaces become 16 bytes in 0x20,
        ' 0x00 pairs; any differing byte in basicModePassword means a user password is set.
        ' basicModePassword must hold at least 16 bytes for this loop.
        array = System.Text.Encoding.Unicode.GetBytes(s)
        For i As Integer = 0 To UBound(array)
            If array(i) <> frmGlobal.engineData.basicModePassword(i) Then
                Me.passwordRequiredFlag = True
            End If
        Next

        If Me.passwordRequiredFlag Then
            Me.myButton.Text = "Enable Advanced Features (Password Required)"
        Else
            Me.myButton.Text = "Enable Advanced Features"
        End If

        dataChangedFlag = False

    End Sub

    ''' <summary>
    ''' While the ECU is online, fills the three live labels from realTimeData, otherwise blanks
    ''' them. The fuel factor is stored in tenths offset by 1000, so 1050 shows as 5.0%; the
    ''' ignition factor is in tenths of a degree, so 25 shows as 2.5.
    ''' </summary>
    Public Sub updateRpm()

        If frmGlobal.ecuOnline Then
            myLabel(0).Text = "RPM " & frmGlobal.realTimeData.rpm.cal.ToString("F0")
            Dim temp As Single = (frmGlobal.realTimeData.basicModeFuelComp - 1000) / 10.0
            myLabel(1).Text = "Fuel" & vbCrLf & "Factor" & vbCrLf & temp.ToString("F1") & "%"
            temp = frmGlobal.realTimeData.basicModeIgnitionComp / 10.0
            myLabel(2).Text = "Ignition" & vbCrLf & "Factor" & vbCrLf & temp.ToString("F1") & _
             frmGlobal.myDegChar
        Else
            myLabel(0).Text = ""
            myLabel(1).Text = ""
            myLabel(2).Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the label for trackbar i, right-aligned 20 pixels from its sub-frame's right edge
    ''' and centred vertically on the trackbar; the text is measured with a temporary Graphics that
    ''' is disposed straight after.
    ''' </summary>
    Public Sub updateValues(ByVal i As Integer)
        Dim newText As String

        Dim graphics As Graphics = Me.CreateGraphics()
        Dim font As Font = myTrackBarLabel(i).Font

        If i < 3 Then
            newText = myTrackBar(i).Value.ToString("F0") & " %"
        Else
            newText = myTrackBar(i).Value.ToString("F0") & " " & frmGlobal.myDegChar
        End If
        Dim size As SizeF = graphics.MeasureString(newText, font)
        graphics.Dispose()
        myTrackBarLabel(i).Text = newText
        Dim left As Single = myTrackBarFrame(i).Width - size.Width - 20
        Dim top As Single = myTrackBar(i).Top + (myTrackBar(i).Height / 2) - (size.Height / 2)
        myTrackBarLabel(i).Location = New Point(left, top)

    End Sub

    ''' <summary>
    ''' Same layout for the idle label, placed 10 pixels right of the idle trackbar and centred on
    ''' it.
    ''' </summary>
    Public Sub updateIdleValue()
        Dim newText As String

        Dim graphics As Graphics = Me.CreateGraphics()
        Dim font As Font = myIdleTrackBarLabel.Font
        newText = "Idle" & vbCrLf & "Rpm" & vbCrLf & "Bump" & vbCrLf
        newText &= myIdleTrackBar.Value.ToString("F0")
        Dim size As SizeF = graphics.MeasureString(newText, font)
        graphics.Dispose()
        myIdleTrackBarLabel.Text = newText
        Dim left As Single = myIdleTrackBar.Right + 10
        Dim top As Single = myIdleTrackBar.Top + (myIdleTrackBar.Height / 2) - (size.Height / 2)
        myIdleTrackBarLabel.Location = New Point(left, top)

    End Sub

    Private Sub myIdleTrackBarValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Every idle change is written and sent at once with no comparison to the stored value;
        ' CShort cannot overflow because the trackbar is limited to -2000 to 2000.
        frmGlobal.engineData.basicModeIdleRpmAdder = CShort(myIdleTrackBar.Value)
        frmEthernet.WriteBasicMode()
        updateIdleValue()

    End Sub

    Private Sub myTrackBarValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As String
        Dim value As Short

        ' Indexes below 3 map to fuel slots 0 to 2, and 3 to 5 map to ignition slots 0 to 2.
        ' Example: trackbar 4 moved to -3 stores -30 in basicModeIgnitionArray(1).
        index = CStr(CType(sender, TrackBar).Tag)
        value = CShort(myTrackBar(CInt(index)).Value * 10)
        If CDbl(index) < 3 Then
            ' Sends only on a real change, which keeps loadData from resending stored values that
            ' are multiples of ten.
            If value <> frmGlobal.engineData.basicModeFuelArray(CInt(index)) Then
                frmGlobal.engineData.basicModeFuelArray(CInt(index)) = value
                frmEthernet.WriteBasicMode()
            End If

        Else
            If value <> frmGlobal.engineData.basicModeIgnitionArray(CInt(index - 3)) Then
                frmGlobal.engineData.basicModeIgnitionArray(CInt(index - 3)) = value
                frmEthernet.WriteBasicMode()
            End If
        End If

        ' The label is refreshed even when nothing was sent.
        updateValues(CInt(index))

    End Sub

    Private Sub myCheckBoxCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim value As Byte

        ' Ignored until the first SetupWindow completes.
        If Not setupFlag Then
            If myCheckBox.Checked = True Then
                value = 1
            Else
                value = 0
            End If

            If value <> frmGlobal.engineData.basicModeRevLimitBump Then
                frmGlobal.engineData.basicModeRevLimitBump = value
                frmEthernet.WriteBasicMode()
            End If
        End If

    End Sub

    Private Sub myHelpButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        frmMain.displayHelp(CStr(9999))
    End Sub

    Private Sub myButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim result As Boolean

        ' Leaving basic mode needs checkPassword to pass; it then clears basicModeEnable, sends it
        ' to the ECU and has frmMain switch modes.
        If Not setupFlag Then
            result = checkPassword()
            If result Then
                frmGlobal.engineData.basicModeEnable = 0
                frmEthernet.WriteBasicMode()
                frmMain.SetupBasicMode(False)
            Else
                frmMain.myMsgBox("Incorrect Password!", myMsgBoxType.Ok)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns true at once when no user password is set. Otherwise it shows frmGetPassword
    ''' modally, then compares arrayData.passwordGuessArray, read after the dialog closes, byte by
    ''' byte with the stored password, and if that fails tries two built-in 16-byte patterns. Each
    ''' comparison runs to UBound(arrayData.passwordArray), so that array sets how many bytes count.
    ''' </summary>
    Private Function checkPassword() As Boolean

        Dim i As Integer
        Dim array(15) As Byte
        Dim result As Boolean

        If passwordRequiredFlag Then

            getPasswordText = "This ECU requires a password to enable the advanced features!"
            frmGetPassword.ShowDialog(Me)
            frmGetPassword.Dispose()

            ' Zeroed so the bytes not set below stay 0 in both patterns.
            For i = 0 To 15
                array(i) = 0
            Next

            result = True
            For i = 0 To UBound(arrayData.passwordArray)
                If frmGlobal.engineData.basicModePassword(i) <> arrayData.passwordGuessArray(i) Then
                    result = False
                End If
            Next

            array(0) = 80
            array(2) = 65
            array(4) = 83
            array(6) = 83
            array(8) = 87
            array(10) = 82
            array(12) = 68
            array(14) = 49
            ' Each fallback check runs only while no earlier comparison has matched.
            If Not result Then
                result = True
                For i = 0 To UBound(arrayData.passwordArray)
                    If array(i) <> arrayData.passwordGuessArray(i) Then
                        result = False
                    End If
                Next
            End If

            array(0) = 80
            array(2) = 65
            array(4) = 83
            array(6) = 83
            array(8) = 87
            array(10) = 82
            array(12) = 68
            array(14) = 50
            If Not result Then
                result = True
                For i = 0 To UBound(arrayData.passwordArray)
                    If array(i) <> arrayData.passwordGuessArray(i) Then
                        result = False
                    End If
                Next
            End If

        Else
            result = True
        End If

        Return result

    End Function

#End Region ' Setup Frame for Display

End Class
