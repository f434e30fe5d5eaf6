Option Explicit On

''' <summary>
''' CAN bus settings window: bus type, bus rate, the six channels sent on the bus and the eight
''' channel mapping bytes. Each edited value is stored in engineData and, when it changes, sent to
''' the unit with WriteSetupBlock.
''' </summary>
Public Class frmCanBus
    Inherits System.Windows.Forms.Form

    Private windowNumber As Integer
    ''' <summary>
    ''' True while loadData sets the controls, so their change handlers do not write to the unit.
    ''' </summary>
    Private setupFlag As Boolean = True

    Private myLabel(15) As Label
    Private typeText As MyTextBox
    Private rateCombo As MyComboBox
    Private channelCombo(5) As MyComboBox
    Private mapText(7) As MyTextBox

    Public Sub New()

        MyBase.New()
        Me.Text = "CAN Bus"
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.Manual
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        ' Index into saveWindow. It must match the literal 78 used in frmActivated.
        windowNumber = 78
        setupForm()

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 78
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' 0 means no window has focus.
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag, so windows closed by shutdown are marked to
        ' reopen.
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' While overrideDisposeFlag is set, the form is hidden rather than disposed.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If

        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        loadData()

    End Sub

    Public Sub SaveFormPosition()

        ' Bounds are saved only in Normal state, so minimized or maximized bounds never overwrite
        ' the saved position.
        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Labels run down the left, one row each: type, rate, channels 1-6, mappings 1-8.
    ''' </summary>
    Private Sub setupForm()
        Dim i As Integer

        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
                .Location = New Point(10, 14 + 26 * i)
            End With
        Next i
        myLabel(0).Text = "CAN Bus Type"
        myLabel(1).Text = "CAN Bus Rate"

        typeText = newNumberBox(0, 0)

        rateCombo = New MyComboBox
        Me.Controls.Add(rateCombo)
        With rateCombo
            .Tag = 0
            .Width = 180
            .Location = New Point(130, myLabel(1).Top - LabelToTextBoxOffset)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            AddHandler .SelectedIndexChanged, AddressOf myCombo_SelectedIndexChanged
        End With

        For i = 0 To UBound(channelCombo)
            myLabel(2 + i).Text = "Channel #" & CStr(i + 1)
            channelCombo(i) = New MyComboBox
            Me.Controls.Add(channelCombo(i))
            With channelCombo(i)
                .Tag = i + 1
                .Width = 180
                .Location = New Point(130, myLabel(2 + i).Top - LabelToTextBoxOffset)
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                AddHandler .SelectedIndexChanged, AddressOf myCombo_SelectedIndexChanged
            End With
        Next i

        For i = 0 To UBound(mapText)
            myLabel(8 + i).Text = "Channel Mapping #" & CStr(i + 1)
            mapText(i) = newNumberBox(8 + i, i + 1)
        Next i

        Me.ClientSize = New Size(320, myLabel(UBound(myLabel)).Bottom + 14)
    End Sub

    ''' <summary>
    ''' A 0-255 whole-number box on label row; Tag 0 is the type, 1-8 the mappings.
    ''' </summary>
    Private Function newNumberBox(ByVal row As Integer, ByVal tag As Integer) As MyTextBox
        Dim box As New MyTextBox
        Me.Controls.Add(box)
        With box
            .Tag = tag
            .Width = 180
            .Location = New Point(130, myLabel(row).Top - LabelToTextBoxOffset)
            .TextAlign = HorizontalAlignment.Center
            .myMinValue = 0
            .myMaxValue = 255
            .myFormat = "F0"
            AddHandler .LostFocus, AddressOf mytext_LostFocus
        End With
        Return box
    End Function

    ''' <summary>
    ''' Fills every control from engineData. The lists are rebuilt each time, because the channel
    ''' lists show the user input names (run again when those names change).
    ''' Item n of a channel list is user input n (0 = none).
    ''' </summary>
    Public Sub loadData()
        Dim i, j As Integer

        setupFlag = True

        typeText.Text = engineData.canBusType.ToString("F0")
        typeText.myValue = engineData.canBusType
        rateCombo.Items.Clear()
        For i = 0 To UBound(canBusRateArray)
            rateCombo.Items.Add(canBusRateArray(i))
        Next i
        rateCombo.SelectedIndex = engineData.canBusRate

        For i = 0 To UBound(channelCombo)
            With channelCombo(i)
                .Items.Clear()
                .Items.Add("None")
                For j = 0 To UBound(engineData.user)
                    .Items.Add("U" & CStr(j + 1) & ": " & Trim(engineData.user(j).nameString))
                Next j
                .SelectedIndex = engineData.canBusChannelList(i)
            End With
        Next i

        For i = 0 To UBound(mapText)
            mapText(i).Text = engineData.canBusChannelMapping(i).ToString("F0")
            mapText(i).myValue = engineData.canBusChannelMapping(i)
        Next i

        setupFlag = False
    End Sub

    Private Sub myCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim value As Byte

        If (setupFlag = False) Then
            ' Tag 0 is the rate, 1-6 are channels 1-6.
            index = CType(sender, MyComboBox).Tag
            value = CType(sender, MyComboBox).SelectedIndex
            If (index = 0) Then
                If (engineData.canBusRate <> value) Then
                    engineData.canBusRate = value
                    WriteSetupBlock()
                End If
            ElseIf (engineData.canBusChannelList(index - 1) <> value) Then
                engineData.canBusChannelList(index - 1) = value
                WriteSetupBlock()
            End If
        End If
    End Sub

    Private Sub mytext_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim value As Byte

        If (setupFlag = False) Then
            ' Tag 0 is the type, 1-8 are mappings 1-8.
            index = CType(sender, MyTextBox).Tag
            value = CType(sender, MyTextBox).myValue
            If (index = 0) Then
                If (engineData.canBusType <> value) Then
                    engineData.canBusType = value
                    WriteSetupBlock()
                End If
            ElseIf (engineData.canBusChannelMapping(index - 1) <> value) Then
                engineData.canBusChannelMapping(index - 1) = value
                WriteSetupBlock()
            End If
            CType(sender, MyTextBox).Text = value.ToString("F0")
        End If
    End Sub

End Class
