Option Explicit On

''' <summary>
''' Channel Selection dialog, shown modal by frmDataAcquisition's Channel button. Each item is one
''' bit of engineData.dataAcqSaveList (bit b of byte n is channel n * 8 + b, in the order the
''' data-logger file header lists them). A change sets dataAcquisitionChannelsChangedFlag, and
''' the list is sent with WriteSetupBlock when the dialog closes.
''' </summary>
Public Class frmDataAcquisitionChannel
    Inherits System.Windows.Forms.Form

    Private windowNumber As Integer
    ''' <summary>
    ''' True while updateValues fills the list, so ItemCheck does not change the save list.
    ''' </summary>
    Private setupFlag As Boolean = True

    ''' <summary>
    ''' Fixed names, one string per save-list byte, bits 0-7 split by "|". Empty entries are the
    ''' user, analog, frequency and data expander names filled in by updateValues, or unused bits.
    ''' </summary>
    Private Shared ReadOnly fixedNames() As String = {
        "RPM|RPM Rate|Air Temp|Coolant Temp|TPS|TPS Rate|MAP|MAP Rate",
        "MAF|MAF Load|MAF Load Rate|Barometer|Battery Volt|Speed|Launch Control Time|Launch Control Rev Limit",
        "Fuel Open Time|Fuel Duty Cycle|Fuel Angle|Accel Compensation - Fuel|Starting Compensation - Fuel|Air Temp Compensation - Fuel|Coolant Temp Compensation - Fuel|Barometer Compensation - Fuel",
        "Map Compensation - Fuel|||||||",
        "|Ignition Angle|Air Temp Compensation - Ignition|Coolant Temp Compensation - Ignition|Digital Input Compensation - Ignition|Digital Input Compensation - Fuel||",
        "||||||Traction Control Compensation - Ignition|Launch Control Compensation - Ignition",
        "Digital Inputs|||||||",
        "|||||Digital Outputs|Digital Output Over Current|Digital Output Current",
        "IAC Position|IAC RPM|IAC State|IAC Position Desired|Injector/Coil Over Current|System Temperature|Sensor Error|Open/Charge Time Clip",
        "Driven Wheel Speed #1|Driven Wheel Speed #2|Avg Driven Wheel Speed|Non Driven Wheel Speed #1|Non Driven Wheel Speed #2|Avg Non Driven Wheel Speed|Percent Slip|Driven Wheel Speed Rate of Change",
        "Traction Control - Ignition Percent Cut|Traction Control Desired Percent Slip|Traction Control Desired Wheel Speed Rate of Change|Measured Lambda #1|Measured Lambda #2|Target Lambda|Measured #1-Target|Measured #2-Target",
        "Lambda Status|Lambda STF #1|Lambda STF #2|Lambda LTF|PWM Duty Cycle #1/#2|PWM Duty Cycle #3/#4|PWM Duty Cycle #5/#6|PWM Duty Cycle #7/#8",
        "|||||||",
        "|||||||",
        "siExtra[0]|siExtra[1]|siExtra[2]|siExtra[3]|uiExtra[0]|uiExtra[1]|uiExtra[2]|uiExtra[3]",
        "|||||||",
        "|||||||",
        "|||||||",
        "Accel Base Comp|Accel Time|Accel Load Comp|Accel Temp Comp|Accel RPM Comp|IAC Compensation - Ignition|Ignition Percent Cut|Speed Limit - Ignition Percent Cut",
        "|||||||",
        "|||||||",
        "IAC Fuel Comp|IAC Fuel Bump Comp|Crank Error Count|Power On Count|Fuel Status|Ignition Status||"}

    Private channelList As CheckedListBox
    ''' <summary>
    ''' Channel number (save-list byte * 8 + bit) of each list item.
    ''' </summary>
    Private itemChannel As New List(Of Integer)
    Private okButton As Button

    Public Sub New()

        MyBase.New()
        Me.Text = "Channel Selection"
        Me.ClientSize = New Size(380, 480)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.HelpButton = True
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        ' Index into saveWindow. It must match the literal 30 used in frmActivated.
        windowNumber = 30

        okButton = New Button
        Me.Controls.Add(okButton)
        With okButton
            .Text = "OK"
            .DialogResult = DialogResult.OK
            .Location = New Point(Me.ClientSize.Width - .Width - 10, Me.ClientSize.Height - .Height - 10)
        End With
        Me.AcceptButton = okButton

        channelList = New CheckedListBox
        Me.Controls.Add(channelList)
        With channelList
            .CheckOnClick = True
            .IntegralHeight = False
            .Location = New Point(10, 10)
            .Size = New Size(Me.ClientSize.Width - 20, okButton.Top - 20)
            AddHandler .ItemCheck, AddressOf channelList_ItemCheck
        End With

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 30
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' 0 means no window has focus.
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Each opening starts with the changed flag clear and the list loaded from engineData.
    ''' </summary>
    Private Sub frmVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If (Me.Visible = True) Then
            dataAcquisitionChannelsChangedFlag = False
            updateValues()
        End If
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState

        ' The changed save list goes to the unit once, when the dialog closes.
        If (dataAcquisitionChannelsChangedFlag = True) Then
            WriteSetupBlock()
        End If

        ' A modal dialog is only hidden by Close, so only a modeless show needs the close cancelled.
        If (overrideDisposeFlag = True) And (Me.Modal = False) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list with the current channel names and ticks the channels whose save-list
    ''' bit is set. Called again when user, analog, frequency or digital names change.
    ''' </summary>
    Public Sub updateValues()
        Dim names(8 * fixedNames.Length - 1) As String
        Dim i, bit, topIndex As Integer

        For i = 0 To UBound(fixedNames)
            fixedNames(i).Split("|"c).CopyTo(names, i * 8)
        Next i
        For i = 0 To 7
            names(25 + i) = "U" & CStr(i + 1) & ": " & Trim(engineData.user(i).nameString) & " Compensation - Fuel"
            names(38 + i) = "U" & CStr(i + 1) & ": " & Trim(engineData.user(i).nameString) & " Compensation - Ignition"
            names(49 + i) = Trim(engineData.analogChannelName(i).nameString)
            names(120 + i) = "PWM Control Desired #" & CStr(i + 1)
            names(128 + i) = "Analog #" & CStr(i + 1) & " (volts)"
            names(136 + i) = "PWM Control Measured #" & CStr(i + 1)
            names(152 + i) = "Cylinder #" & CStr(i + 1) & " Compensation - Fuel"
            names(160 + i) = "Cylinder #" & CStr(i + 1) & " Compensation - Ignition"
        Next i
        For i = 0 To 3
            names(57 + i) = Trim(engineData.frequencyChannelName(i).nameString)
        Next i
        For i = 0 To 11
            names(96 + i) = Trim(dataExpander(i).nameString)
        Next i

        setupFlag = True
        topIndex = channelList.TopIndex
        channelList.Items.Clear()
        itemChannel.Clear()
        For i = 0 To UBound(names)
            If (names(i) <> "") Then
                bit = 1 << (i Mod 8)
                channelList.Items.Add(names(i), (engineData.dataAcqSaveList(i \ 8) And bit) <> 0)
                itemChannel.Add(i)
            End If
        Next i
        If (topIndex < channelList.Items.Count) Then channelList.TopIndex = topIndex
        setupFlag = False
    End Sub

    Private Sub channelList_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs)
        Dim channel As Integer
        Dim bit As Byte

        If (setupFlag = False) Then
            channel = itemChannel(e.Index)
            bit = 1 << (channel Mod 8)
            If (e.NewValue = CheckState.Checked) Then
                engineData.dataAcqSaveList(channel \ 8) = engineData.dataAcqSaveList(channel \ 8) Or bit
            Else
                engineData.dataAcqSaveList(channel \ 8) = engineData.dataAcqSaveList(channel \ 8) And (Not bit)
            End If
            dataAcquisitionChannelsChangedFlag = True
        End If
    End Sub

End Class
