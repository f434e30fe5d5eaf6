''' <summary>
''' A dialog that edits three thermistor calibration resistances for the channel chosen by
''' thermistorCalIndex, then rebuilds and sends that channel's temperature table. Each time it
''' becomes visible, the first show builds the controls through setupFrame and later shows call
''' loadData alone. loadData fills the boxes from engineData.tempSensorResistance and copies the raw
''' values into resistanceSave. Calibrate writes the boxes back, runs ComputeTemperatureArray, and
''' either sends the setup block and table and closes, or restores the saved values and stays open.
''' </summary>
Public Class frmSensor1

#Region " Additional Controls "
    Private infoText As System.Windows.Forms.Label
    Private myText(2) As MyTextBox
    Private myLabel(2) As Label
    Private myButton(1) As Button
    ''' <summary>
    ''' Filled by loadData so a failed calibration can put back the exact raw values.
    ''' </summary>
    Private resistanceSave(2) As UInt16 'needs to be same size as resistance array in frmGlobal.engineData
#End Region

    ' this subroutine builds the temperature dialog
    Private Sub setupFrame()
        Dim i As Integer

        ' The size is set first because the button positions below are taken from ClientSize.
        Me.ClientSize = New System.Drawing.Point(350, 200)

        infoText = New System.Windows.Forms.Label
        Me.Controls.Add(infoText)
        With infoText
            .AutoSize = True
            .Text = "Thermistor calibration requires three resistance/temperature points." + vbNewLine + vbNewLine + " Please enter the calibration points and click calibrate." + vbNewLine
            .Location = New System.Drawing.Point(10, 10)
        End With

        For i = 0 To UBound(myButton)
            myButton(i) = New Button
            Me.Controls.Add(myButton(i))
            myButton(i).Width = 75
        Next i

        myButton(0).Text = "Calibrate"
        myButton(1).Text = "Cancel"

        myButton(0).Location = New System.Drawing.Point(20, Me.ClientSize.Height - myButton(0).Height - 10)
        ' Cancel is right-aligned: with width 350 and button width 75, x = 350 - 20 - 75 = 255.
        myButton(1).Location = New System.Drawing.Point(Me.ClientSize.Width - 20 - myButton(1).Width, Me.ClientSize.Height - myButton(0).Height - 10)

        AddHandler myButton(0).Click, New EventHandler(AddressOf Me.myDoneButtonClick)
        AddHandler myButton(1).Click, New EventHandler(AddressOf Me.myCancelButtonClick)

        For i = 0 To UBound(myText)
            myText(i) = New MyTextBox
            Me.Controls.Add(myText(i))
            With myText(i)
                .Width = 100
                .TextAlign = HorizontalAlignment.Center
                ' These bounds and the whole-number format apply to every resistance box.
                .myMinValue = 0
                .myMaxValue = 116000
                .myFormat = "F0"
            End With

            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
            End With
        Next i

        myLabel(0).Text = " Resistance at  0" & frmGlobal.myDegChar & "C (32" & frmGlobal.myDegChar & "F)"
        myLabel(1).Text = " Resistance at 20" & frmGlobal.myDegChar & "C (68" & frmGlobal.myDegChar & "F)"
        myLabel(2).Text = " Resistance at 80" & frmGlobal.myDegChar & "C (176" & frmGlobal.myDegChar & "F)"

        myLabel(0).Location = New System.Drawing.Point(10, infoText.Bottom + 15)
        For i = 1 To UBound(myLabel)
            myLabel(i).Location = New System.Drawing.Point(10, myLabel(i - 1).Bottom + 15)
        Next i

        For i = 0 To UBound(myText)
            ' Every box uses the first label's right edge for x, so the boxes form one column; the
            ' -2 lines each box up with its label.
            myText(i).Location = New Point(myLabel(0).Right + 30, myLabel(i).Top - 2)
        Next i

        ' setupFrame ends by loading values, so the first show needs no separate loadData call.
        loadData()
    End Sub

    Private Sub loadData()
        Dim i As Integer

        'Setup temperature text boxes
        For i = 0 To 2
            ' Column i is the i-th calibration point, in the order 0, 20 and 80 degrees given by
            ' the labels.
            myText(i).Text = EcuUnitsToTempResistance(engineData.tempSensorResistance(thermistorCalIndex, i))
            ' The raw stored value is saved, not the converted text, so a restore gives back
            ' exactly what was there.
            resistanceSave(i) = engineData.tempSensorResistance(thermistorCalIndex, i)
        Next i
    End Sub

    Private Sub myDoneButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim val2 As Boolean

        Dim i As Integer
        For i = 0 To 2
            ' The new points go into engineData before ComputeTemperatureArray runs, because that
            ' call receives only the sensor type and the channel index.
            engineData.tempSensorResistance(thermistorCalIndex, i) = TempResistanceToEcuUnits(myText(i).SingleValue)
        Next

        ' The type of the channel calibrated: air, coolant, then the two analog-input thermistors.
        Dim sensorTypes() As Byte = {engineData.airTempSensorType, engineData.waterTempSensorType, engineData.user1TempSensorType, engineData.user2TempSensorType}
        ' For example, index 2 selects user1TempSensorType for the first analog-input thermistor.
        val2 = ComputeTemperatureArray(sensorTypes(thermistorCalIndex), thermistorCalIndex)

        If val2 = True Then
            ' The setup block is written before the table for this channel.
            frmEthernet.WriteSetupBlock()
            frmEthernet.WriteTemperatureArray(thermistorCalIndex)
        Else
            ' If the computation fails, the old points are restored and the dialog stays open so
            ' the values can be corrected.
            For i = 0 To 2
                engineData.tempSensorResistance(thermistorCalIndex, i) = resistanceSave(i)
            Next
        End If

        If val2 = True Then
            Me.Close()
        End If
    End Sub

    Private Sub myCancelButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Close only hides a dialog (Dispose inside ShowDialog leaves the owner disabled under Mono), so
    ''' the controls are built on the first show and every show reloads them.
    ''' </summary>
    Private Sub frmSensor1_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible = False Then Exit Sub
        ' myText(0) is Nothing only until setupFrame has run once.
        If myText(0) Is Nothing Then setupFrame() Else loadData()

        ' Only indexes 0 to 3 get a specific title; any other index keeps the title the dialog has,
        ' at first the designer title "Calibrate Thermistor".
        Select Case thermistorCalIndex
            Case 0
                Me.Text = "Air Temperature - Calibration"
            Case 1
                Me.Text = "Coolant Temperature - Calibration"
            Case 2
                Me.Text = "Analog Input #5 - Thermistor Calibration"
            Case 3
                Me.Text = "Analog Input #7 - Thermistor Calibration"
        End Select
    End Sub
End Class
