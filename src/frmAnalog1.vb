' Edits four analog cut settings, each made of an input channel, a cut type and two trip points
' kept in engineData.analogCutChannel, analogCutType and analogCutPoints. SetupWindow restores the
' window; on its first call it builds the controls through SetupFrame, which fills them and places
' them with moveFrame, and on later calls it only refreshes them through updateWindow. Edits in
' the combo boxes or text boxes are converted to ECU units and stored in engineData. They are sent
' with WriteAnalogArrays only when they differ from the stored value, after which updateWindow
' redraws every cut from engineData.
Option Explicit On

Public Class frmAnalog1
    ''' <summary>
    ''' Set to 52 in New; it indexes saveWindow and is the value put in windowWithFocus while this
    ''' form is active.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' Stays True until SetupFrame has returned, so the SelectedIndexChanged and LostFocus handlers
    ''' ignore events raised while controls are being created and filled.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' Index 0 to 3 is the cut number, shown as "Cut #1" to "Cut #4", and the same index is stored
    ''' in each combo's Tag.
    ''' </summary>
    Dim myFrame(3) As MyFrameBox
    Dim myChannelCombo(3) As MyComboBox
    Dim myTypeCombo(3) As MyComboBox
    ''' <summary>
    ''' Second index 0 and 1 are the point labels matching the two myText columns; index 2 is the
    ''' units label.
    ''' </summary>
    Dim myLabel(3, 2) As Label
    Dim myText(3, 1) As MyTextBox

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        windowNumber = 52
        setupFlag = True
    End Sub


    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 52
        If ignitionOnlyFlag Then
            Me.Text = "User Inputs: Cut Ignition"
        Else
            Me.Text = "User Inputs: Cut Fuel/Ignition"
        End If
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears open, so a close for any other reason leaves it set, while the
        ' window state is stored on every close.
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False
        saveWindow(windowNumber).windowState = CType(Me.WindowState, Integer)
        ' With overrideDisposeFlag the form is hidden rather than disposed, so its controls and
        ' the cleared setupFlag survive and the next SetupWindow call only refreshes.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Update the window position, if window is in normal state
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ' The client size is fixed here rather than restored from the saved width and height;
            ' 850 by 170 holds four 200 by 150 frames, the last ending at x = 840.
            Me.ClientSize = New Point(850, 170)
        End If
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)

        Me.Visible = True
        ' Controls are built once; later calls just reload values from engineData.
        If setupFlag Then
            SetupFrame()
            setupFlag = False
        Else
            updateWindow()
        End If
    End Sub

    Public Sub SaveFormPosition()
        ' Save window position for next time program is started
        ' (normal state only)
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        SaveFormPosition()
        Me.Refresh()

    End Sub

    Private Sub SetupFrame()
        Dim i, j As Integer

        For i = 0 To UBound(myFrame)
            myFrame(i) = New MyFrameBox
            Me.Controls.Add(myFrame(i))
            myFrame(i).Text = "Cut #" + CStr(i + 1)
            myFrame(i).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)

            myChannelCombo(i) = New MyComboBox
            myFrame(i).Controls.Add(myChannelCombo(i))
            myChannelCombo(i).Tag = i

            myTypeCombo(i) = New MyComboBox
            myFrame(i).Controls.Add(myTypeCombo(i))
            myTypeCombo(i).Tag = i

            myTypeCombo(i).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            myChannelCombo(i).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Next

        For i = 0 To UBound(myLabel)
            For j = 0 To 1
                myLabel(i, j) = New Label
                myText(i, j) = New MyTextBox
                myFrame(i).Controls.Add(myLabel(i, j))
                myFrame(i).Controls.Add(myText(i, j))
                myLabel(i, j).AutoSize = True
                myLabel(i, j).Text = "Point #" + CStr(j + 1)
                myLabel(i, j).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)

                myText(i, j).Width = 50

                myText(i, j).TextAlign = HorizontalAlignment.Center
                ' Packs cut and point into one number so myText_LostFocus can recover both, e.g.
                ' cut index 2, point index 1 gives 2 + 10 = 12.
                myText(i, j).Tag = CInt(i + (10 * j))
                myText(i, j).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
                AddHandler myText(i, j).LostFocus, AddressOf myText_LostFocus
                myText(i, j).myMinValue = 0
                myText(i, j).myMaxValue = 6000
            Next

            myLabel(i, 2) = New Label
            myFrame(i).Controls.Add(myLabel(i, 2))
            myLabel(i, 2).AutoSize = True
            myLabel(i, 2).Text = "(Volts)"
            myLabel(i, 2).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Next

        For i = 0 To UBound(myTypeCombo)
            myTypeCombo(i).Items.Clear()
            For j = 0 To UBound(analogCutTypeArray)
                myTypeCombo(i).Items.Add(analogCutTypeArray(j))
                myTypeCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            Next
            AddHandler myTypeCombo(i).SelectedIndexChanged, AddressOf myTypeCombo_SelectedIndexChanged
        Next

        For i = 0 To UBound(myChannelCombo)
            myChannelCombo(i).Items.Clear()
            For j = 0 To UBound(analogCutChannelArray)
                myChannelCombo(i).Items.Add(analogCutChannelArray(j))
                myChannelCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            Next
            AddHandler myChannelCombo(i).SelectedIndexChanged, AddressOf myChannelCombo_SelectedIndexChanged
        Next

        ' Runs while setupFlag is still True, so setting SelectedIndex here fires the handlers
        ' without writing anything back.
        updateWindow()
        moveFrame()

    End Sub

    Private Sub moveFrame()
        Const frameWidth As Integer = 200
        Const frameHeight As Integer = 150
        Dim i, j, leftGap As Integer

        For i = 0 To UBound(myFrame)
            ' Frames sit 210 pixels apart: x = 10, 220, 430 and 640.
            myFrame(i).Location = New Point(10 + (10 + frameWidth) * i, 10)
            myFrame(i).Size = New Point(frameWidth, frameHeight)
        Next

        For i = 0 To UBound(myChannelCombo)
            myChannelCombo(i).Location = New Point(10, 20)
            myChannelCombo(i).Width = frameWidth - 20
            myChannelCombo(i).Tag = i
            myTypeCombo(i).Location = New Point(10, 50)
            myTypeCombo(i).Width = frameWidth - 20
        Next

        For i = 0 To UBound(myLabel)
            ' With a 200 wide frame and 50 wide text box this is 200 - 50 - 15 = 135, leaving a 15
            ' pixel margin on the right to match the 15 on the left.
            leftGap = myFrame(i).Width - myText(i, 1).Width - 15

            myLabel(i, 0).Location = New Point(15, 100)
            myText(i, 0).Location = New Point(15, 120)
            myLabel(i, 1).Location = New Point(leftGap, 100)
            myText(i, 1).Location = New Point(leftGap, 120)
            ' Placed after the first point box, at 15 + 50 + 15 = 80.
            myLabel(i, 2).Location = New Point(myText(i, 0).Right + 15, 120)
        Next
    End Sub

    Private Sub myTypeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim channel As Integer
        Dim myNewValue As Integer

        ' The Tag set in SetupFrame identifies which cut raised the event, since all four combos
        ' share this handler.
        channel = CInt(CType(sender, MyComboBox).Tag)

        If Not setupFlag Then

            myNewValue = myTypeCombo(channel).SelectedIndex

            ' Writes only on a real change; updateWindow also sets SelectedIndex, and that
            ' re-raised event then finds the value equal and writes nothing.
            If myNewValue <> engineData.analogCutType(channel) Then
                engineData.analogCutType(channel) = CByte(myNewValue)
                WriteAnalogArrays()
            End If

            updateWindow()
        End If

    End Sub

    Private Sub myChannelCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim channel As Integer
        Dim myNewValue As Integer

        channel = CInt(CType(sender, MyComboBox).Tag)

        If Not setupFlag Then
            myNewValue = myChannelCombo(channel).SelectedIndex

            If myNewValue <> engineData.analogCutChannel(channel) Then
                engineData.analogCutChannel(channel) = CByte(myNewValue)
                ' Index 0 means no channel, so the type is reset to 0, which hides the point
                ' boxes. In ignition-only mode the type combos are hidden, so the type is set to 2
                ' for any chosen channel.
                If myNewValue = 0 Then
                    engineData.analogCutType(channel) = 0
                ElseIf ignitionOnlyFlag Then
                    engineData.analogCutType(channel) = 2
                End If
                WriteAnalogArrays()
            End If

            updateWindow()
        End If

    End Sub

    Public Sub updateWindow()
        Dim i, j As Integer
        Dim visibleFlag As Boolean

        ' The loop bounds come from the engineData arrays, so their upper bounds must not exceed
        ' the 3 and 1 used for the control arrays.
        For i = 0 To UBound(engineData.analogCutType)
            myTypeCombo(i).SelectedIndex = engineData.analogCutType(i)
            myChannelCombo(i).SelectedIndex = engineData.analogCutChannel(i)

            For j = 0 To UBound(engineData.analogCutPoints, 2)
                ' Channel index 0 is "none"; the rest, less one, fall into groups 0-7 shown in
                ' volts, 8-11 as temperature and 12-15 as frequency, and anything else blanks the
                ' boxes.
                Select Case (engineData.analogCutChannel(i) - 1)
                    Case 0, 1, 2, 3, 4, 5, 6, 7
                        myText(i, j).Text = EcuUnitsToVolts(engineData.analogCutPoints(i, j)).ToString("F2")
                        myLabel(i, 2).Text = "(Volts)"

                    Case 8, 9, 10, 11
                        myText(i, j).Text = EcuUnitsToTemperature(engineData.analogCutPoints(i, j)).ToString("F1")

                        If engineData.systemTempType = 0 Then
                            ' systemTempType 0 selects Fahrenheit for the unit label, any other
                            ' value Celsius.
                            myLabel(i, 2).Text = "(" & frmGlobal.myDegChar & "F)"
                        Else
                            myLabel(i, 2).Text = "(" & frmGlobal.myDegChar & "C)"
                        End If

                    Case 12, 13, 14, 15
                        myText(i, j).Text = CStr(EcuUnitsToFrequency(CShort(engineData.analogCutPoints(i, j).ToString("F1"))))
                        myLabel(i, 2).Text = "(Hz)"

                    Case Else
                        myText(i, j).Text = ""
                End Select
            Next
        Next

        For i = 0 To UBound(engineData.analogCutChannel)
            ' With no channel selected the type combo is hidden.
            If engineData.analogCutChannel(i) = 0 Then
                visibleFlag = False
            Else
                visibleFlag = True
            End If
            myTypeCombo(i).Visible = visibleFlag

            ' A type of 0 hides both points and the units label.
            If engineData.analogCutType(i) = 0 Then
                visibleFlag = False
            Else
                visibleFlag = True
            End If
            For j = 0 To UBound(engineData.analogCutPoints, 2)
                myLabel(i, j).Visible = visibleFlag
                myText(i, j).Visible = visibleFlag
            Next

            myLabel(i, 2).Visible = visibleFlag

        Next

        ' Hide the type combo box if in ignition-only mode
        If ignitionOnlyFlag Then
            ' Applied after the loop so it overrides the visibility just set for every type combo.
            For j = 0 To 3
                myTypeCombo(j).Visible = False
            Next
        End If
    End Sub

    Private Sub myText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim channel, point, tag As Integer
        Dim myNewValue As Single
        Dim myShort As Short
        Dim myTextBox As MyTextBox

        If Not setupFlag Then
            myTextBox = DirectCast(sender, MyTextBox)
            tag = CInt(myTextBox.Tag)
            ' Reverses the Tag packing: tag 12 gives point 12 \ 10 = 1 and channel 12 - 10 = 2.
            point = tag \ 10    ' Integer divide operator
            channel = tag - (point * 10)

            myNewValue = CSng(myText(channel, point).SingleValue)

            ' Uses the same channel groups as updateWindow, but group 7 is converted with 22
            ' instead of the 5 used for groups 0 to 6.
            Select Case (engineData.analogCutChannel(channel) - 1)
                Case 0, 1, 2, 3, 4, 5, 6
                    myShort = CType(VoltsToEcuUnits(myNewValue, 5), Short)

                Case 7
                    myShort = CType(VoltsToEcuUnits(myNewValue, 22), Short)

                Case 8, 9, 10, 11
                    myShort = TemperatureToEcuUnits(myNewValue)

                Case 12, 13, 14, 15
                    myShort = frequencyToEcuUnits(myNewValue)

                Case Else
                    myShort = 0
            End Select

            ' Sends data only when the converted value changed, so leaving a box without editing
            ' writes nothing.
            If myShort <> engineData.analogCutPoints(channel, point) Then
                engineData.analogCutPoints(channel, point) = myShort
                WriteAnalogArrays()
            End If

            ' Redisplays the stored ECU value converted back, so the box shows the rounded result
            ' of the conversion rather than the typed text.
            updateWindow()
        End If

    End Sub

End Class
