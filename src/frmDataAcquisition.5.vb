' Handles the data acquisition form's controls. Its buttons pass Get Directory, Start/Stop, Erase
' and Bulk Erase requests to frmEthernet. When the channel dialog reports a change, the file
' length is recomputed and then an erase is sent. computeChannels sizes a record from the bits set
' in engineData.dataAcqSaveList. calPwmCtrlData maps a channel's closed-loop type to a display
' scale and returns a format string through its ByRef argument.
Partial Public Class frmDataAcquisition
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Private Sub MyCancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Only raises cancelFlag; the click does nothing else.
        cancelFlag = True

    End Sub


    Private Function computeChannels() As UInt16
        ' Starts at 2 and adds 2 for each bit set in every save-list byte; e.g. bytes &H03 and
        ' &H80 set three bits, giving 2 + 6 = 8. An empty list returns 2.
        Dim w As UInt16 = 2

        For index = 0 To UBound(engineData.dataAcqSaveList)
            For bit = 0 To 7
                Dim mask As Byte = 2 ^ bit
                If (engineData.dataAcqSaveList(index) And mask) Then
                    w = w + 2
                End If
            Next bit
        Next index

        Return w
    End Function

#Region "Called Data Acq Channels form"
    Private Sub ChannelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChannelButton.Click
        frmDataAcquisitionChannel.ShowDialog(Me)
        ' Read after the modal dialog closes, so any change made there is seen; the file length is
        ' recomputed before the unit's stored data is erased.
        If dataAcquisitionChannelsChangedFlag Then
            computeFileLength()
            frmEthernet.DataAcqErase()
        End If
        frmMain.BringToFront()
    End Sub

    ' Get Directory, Manual Start, Erase Files and Bulk Erase each send their command to the unit.
    Private Sub GetDirectoryButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GetDirectoryButton.Click
        frmEthernet.ReadDataAcqDirectory()
    End Sub
    Private Sub StartButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartButton.Click
        frmEthernet.DataAcqStartStop()
    End Sub
    Private Sub eraseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles eraseButton.Click
        frmEthernet.DataAcqErase()
    End Sub
    Private Sub BulkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BulkButton.Click
        frmEthernet.DataAcqBulkErase()
    End Sub

    Private Sub FileLengthButtonCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only the ninth file length option (index 8) lets the user type a length.
        If fileLengthButton(8).Checked Then
            fileLengthText.Enabled = True
        Else
            fileLengthText.Enabled = False
        End If
    End Sub

    Private Sub FileLengthTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        With fileLengthText
            ' Replaces the typed text with the control's value shown in its own format.
            .Text = Format(.myValue, .myFormat)
        End With
    End Sub

#End Region

    Private Function calPwmCtrlData(ByVal i As Integer, ByRef formatStr As String) As Single
        '#####  Analog Value Control
        Dim pwmCtrlData As Single = 1
        Dim range As Integer
        ' The scale defaults to 1 with no decimals; each branch below overrides both the factor
        ' and the ByRef format.
        formatStr = "F0"
        Dim base As Byte = dataAcquisitionClosedLoopType(i)
        If base >= PWM_CLOSED_LOOP_TYPE_ANALOG_1 AndAlso base <= PWM_CLOSED_LOOP_TYPE_ANALOG_8 Then
            pwmCtrlData = 0.001
            formatStr = "F2"
        ElseIf base = PWM_CLOSED_LOOP_TYPE_TPS Then
            pwmCtrlData = 0.1
            formatStr = "F1"
        ElseIf base = PWM_CLOSED_LOOP_TYPE_MAP Then
            pwmCtrlData = 0.01
            formatStr = "F1"
        ElseIf base = PWM_CLOSED_LOOP_TYPE_AIR Then
            pwmCtrlData = 0.1
            formatStr = "F1"
        ElseIf base = PWM_CLOSED_LOOP_TYPE_WATER Then
            pwmCtrlData = 0.1
            formatStr = "F1"
        ElseIf base >= PWM_CLOSED_LOOP_TYPE_USER_1 AndAlso base <= PWM_CLOSED_LOOP_TYPE_USER_8 Then
            ' The offset from the first user type picks that input's range selection. The table
            ' entry divided by 16384 gives the scale, so an entry of 16384 yields 1.0. Lower
            ' selections are shown with more decimals.
            range = dataAcquisitionClosedLoopType(i) - PWM_CLOSED_LOOP_TYPE_USER_1
            pwmCtrlData = userAnalogRange(dataAcquisitionAnalogRange(range)) / 16384
            Select Case dataAcquisitionAnalogRange(range)
                Case 0, 1, 2
                    formatStr = "F3"
                Case 3, 4, 5
                    formatStr = "F2"
                Case 6, 7, 8
                    formatStr = "F1"
                Case Else
                    formatStr = "F0"
            End Select
        Else
            'Special case, use default format.
            pwmCtrlData = 1
            formatStr = "F0"
        End If                              '####

        Return pwmCtrlData
    End Function

#End Region

End Class
