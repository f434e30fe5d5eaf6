''' <summary>
''' Shows a small calibration dialog for one analog channel, chosen by typeFlag as an index into the
''' engineData calibration arrays. The constructor builds every control in code, then loads the
''' stored range, two voltages and two values into them. When a text box loses focus or the range
''' combo changes, the entry is converted to ECU units and stored in engineData, but only if it
''' differs from what is there. Each such store is followed by frmEthernet.WriteUserData, and then
''' every control is reloaded so it shows the stored number converted back. Each text box's Tag is
''' its array index, and that index picks which field is written.
''' </summary>
Public Class frmSetupUserData1

    ''' <summary>
    ''' Index 0 captions the range combo, 1 and 2 caption the two calibration rows, and 3 and 4 head
    ''' the voltage and value columns.
    ''' </summary>
    Private calLabel(4) As Label
    ''' <summary>
    ''' Even indexes are the voltage column and odd indexes the value column; 0 and 1 form point #1,
    ''' and 2 and 3 form point #2.
    ''' </summary>
    Private calText(3) As MyTextBox
    Private calCombo As MyComboBox
    Private doneButton As Button
    Private titleStr As String
    Private nameLabel As Label
    ''' <summary>
    ''' Channel index into the per-channel engineData arrays, set once in the constructor.
    ''' </summary>
    Private myIndex As Byte

    Public Sub New(ByVal typeFlag As Byte, ByVal nameStr As String)
        '    add any initialization after the InitializeComponent() call
        MyBase.New()

        InitializeComponent()
        ' This must be set before setupForm and loadData, because loadData indexes engineData with
        ' it.
        myIndex = typeFlag

        Me.Size = New Point(200, 250)
        Me.Text = "Calibrate"

        titleStr = Trim(nameStr)
        ' The controls must exist before loadData writes into them.
        Call setupForm()
        Call loadData()

    End Sub ' New

    Private Sub setupForm()
        nameLabel = New Label()
        Me.Controls.Add(nameLabel)
        With nameLabel
            .AutoSize = True
            .Text = titleStr
            .Location = New Point((Me.ClientSize.Width - .Width) / 2, 15)
        End With

        Dim I As Integer
        For I = 0 To UBound(calLabel)
            calLabel(I) = New Label()
            Me.Controls.Add(calLabel(I))
            With calLabel(I)
                .AutoSize = True
            End With
        Next I
        calLabel(0).Text = "Range"
        calLabel(1).Text = "Point #1"
        calLabel(2).Text = "Point #2"
        calLabel(3).Text = "Voltage"
        calLabel(4).Text = "Value"
        ' Only the range caption is placed here, because the other labels are positioned from the
        ' combo's Bottom once the combo exists.
        calLabel(0).Location = New Point(10, nameLabel.Bottom + 20)

        calCombo = New MyComboBox()
        Me.Controls.Add(calCombo)
        With calCombo
            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            Dim J As Integer
            For J = 0 To UBound(analogChannelRangeArray)
                .Items.Add((analogChannelRangeArray(J)))
            Next J
            ' The handler is attached only after this assignment, so the default selection stores
            ' nothing.
            .SelectedIndex = 0
            .Location = New Point(calLabel(0).Right + 20, calLabel(0).Top - LabelToTextBoxOffset)
            AddHandler .SelectedIndexChanged, AddressOf calCombo_SelectedIndexChanged
        End With  ' myCombo

        Dim K As Integer
        For K = 0 To UBound(calText)
            calText(K) = New MyTextBox()
            Me.Controls.Add(calText(K))
            With calText(K)
                .Width = 50
                .TextAlign = HorizontalAlignment.Center
                .myMinValue = -32000
                .myMaxValue = 32000
                .myFormat = "F2"
                .Tag = K
                AddHandler .LostFocus, AddressOf calText_LostFocus
            End With
        Next K
        doneButton = New Button
        Me.Controls.Add(doneButton)
        With doneButton
            .Text = "Done"
            .Location = New Point((Me.ClientSize.Width - doneButton.Width) / 2, Me.ClientSize.Height - doneButton.Height - 10)
            AddHandler .Click, AddressOf doneButton_click
        End With
        ' The voltage column starts 20 pixels past the width of the row caption, so the boxes
        ' clear the "Point #1" text.
        calLabel(3).Location = New Point(calLabel(1).Width + 20, Me.calCombo.Bottom + 20)
        calLabel(4).Location = New Point(calLabel(3).Right + 20, calLabel(3).Top)
        calLabel(1).Location = New Point(10, calLabel(3).Bottom + 20)
        calLabel(2).Location = New Point(10, calLabel(1).Bottom + 20)
        calText(0).Location = New Point(calLabel(3).Left, calLabel(1).Top - LabelToTextBoxOffset)
        calText(1).Location = New Point(calLabel(4).Left, calText(0).Top)
        calText(2).Location = New Point(calLabel(3).Left, calLabel(2).Top - LabelToTextBoxOffset)
        calText(3).Location = New Point(calLabel(4).Left, calText(2).Top)
    End Sub

    Private Sub doneButton_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub  ' handler

    Private Sub loadData()
        ' The handler is already attached, so this assignment can raise it. It exits at once
        ' because the index equals the stored range, so loading never writes back.
        calCombo.SelectedIndex = engineData.analogChannelCalRange(myIndex)
        calText(0).Text = EcuUnitsToVolts(engineData.analogChannelCalVoltage1(myIndex)).ToString("F2")
        calText(2).Text = EcuUnitsToVolts(engineData.analogChannelCalVoltage2(myIndex)).ToString("F2")
        ' Values are converted with the channel's stored range, so the same stored units read
        ' differently under another range.
        calText(1).Text = EcuUnitsToUserAnalog(engineData.analogChannelCalValue1(myIndex), engineData.analogChannelCalRange(myIndex)).ToString("F2")
        calText(3).Text = EcuUnitsToUserAnalog(engineData.analogChannelCalValue2(myIndex), engineData.analogChannelCalRange(myIndex)).ToString("F2")
    End Sub

    ' handlers

    Private Sub calText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The Tag is the box's array index, set in setupForm, and it selects the field to update.
        Dim tmpInt As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim tmpSet As Short
        Dim tmpSingle As Single = calText(tmpInt).myValue

        Select Case tmpInt
            Case 0
                ' Voltages are always converted with 5.0 whatever the range, whereas cases 1 and 3
                ' convert through the stored range.
                tmpSet = CShort(VoltsToEcuUnits(tmpSingle, 5.0!))
                ' Nothing is stored or sent unless the converted number differs, so focus passing
                ' through an unedited box causes no write.
                If tmpSet <> engineData.analogChannelCalVoltage1(myIndex) Then
                    engineData.analogChannelCalVoltage1(myIndex) = tmpSet
                    frmEthernet.WriteUserData()
                End If

            Case 2
                tmpSet = CShort(VoltsToEcuUnits(tmpSingle, 5.0!))
                If tmpSet <> engineData.analogChannelCalVoltage2(myIndex) Then
                    engineData.analogChannelCalVoltage2(myIndex) = tmpSet
                    frmEthernet.WriteUserData()
                End If

            Case 1
                tmpSet = UserAnalogToEcuUnits(tmpSingle, engineData.analogChannelCalRange(myIndex))
                If tmpSet <> engineData.analogChannelCalValue1(myIndex) Then
                    engineData.analogChannelCalValue1(myIndex) = tmpSet
                    frmEthernet.WriteUserData()
                End If

            Case 3
                tmpSet = UserAnalogToEcuUnits(tmpSingle, engineData.analogChannelCalRange(myIndex))
                If tmpSet <> engineData.analogChannelCalValue2(myIndex) Then
                    engineData.analogChannelCalValue2(myIndex) = tmpSet
                    frmEthernet.WriteUserData()
                End If
            Case Else
                Debug.Print("Case " & tmpInt & " not done")
        End Select
        ' Reloading happens even when nothing changed, so the box drops the typed text and shows
        ' the stored units converted back in F2 format.
        Call loadData()
    End Sub ' handler

    Private Sub calCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Returning here when the index equals the stored range blocks the write when loadData
        ' itself sets the selection.
        If calCombo.SelectedIndex = engineData.analogChannelCalRange(myIndex) Then Exit Sub
        engineData.analogChannelCalRange(myIndex) = CByte(calCombo.SelectedIndex)
        frmEthernet.WriteUserData()
        ' Reloading makes both value boxes show their stored units under the newly chosen range.
        Call loadData()
    End Sub ' handler

End Class  ' FormSetupUserData1
