''' <summary>
''' The display, diagnostics and setup windows, opened as the program opens them,
''' online against the stand-in: what they show comes from its real-time packet, what they edit
''' reaches it.
''' </summary>
Public Class WindowTests
    Implements IDisposable

    ''' <summary>
    ''' Closes the windows these tests open, as a user would. Every open window lengthens frmMain's
    ''' poll, and a test that stops the stand-in and restarts the program must not meet a poll.
    ''' </summary>
    Friend Shared Sub CloseWindows()
        If App.MainForm Is Nothing Then Return
        Ui(Sub()
               With welmeLin.My.MyProject.Forms
                   For Each window As Form In {.frmData, .frmStatus, .frmInputDiagnostics, .frmCanBus, .frmDataExpander, .frmOutputDiagnostics, .frmDataAcquisition}
                       If window.Visible Then window.Close()
                   Next
               End With
           End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseWindows()
    End Sub

    ''' <summary>
    ''' Waits until frmMain's polling has read the real-time packet twice more, so every window
    ''' open now has been refreshed from a packet.
    ''' </summary>
    Private Shared Sub WaitForPolls()
        Dim count = Ecu.Sent(&HA).Count + 2
        Dim deadline = DateTime.Now.AddSeconds(10)
        While Ecu.Sent(&HA).Count < count AndAlso DateTime.Now < deadline
            Threading.Thread.Sleep(50)
        End While
    End Sub

    ''' <summary>The grid of a window: label cell text → the cell beside it.</summary>
    Private Shared Function Cells(ByVal window As Form) As Dictionary(Of String, DataGridViewCell)
        Dim grid = window.Controls.OfType(Of DataGridView)().First()
        Dim found As New Dictionary(Of String, DataGridViewCell)
        For Each row As DataGridViewRow In grid.Rows
            For c = 0 To grid.ColumnCount - 2
                If TypeOf row.Cells(c).Value Is String Then found(CStr(row.Cells(c).Value)) = row.Cells(c + 1)
            Next
        Next
        Return found
    End Function

    <Fact>
    Public Sub DataStatusAndInputWindowsShowTheRealTimePacket()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Ui(Sub()
               Main.MenuData.PerformClick()
               Main.MenuStatus.PerformClick()
               Main.MenuInputDiagnostics.PerformClick()
           End Sub)
        WaitForPolls()
        Ui(Sub()
               ' The stand-in's battery swings 13.6-14.0 V; the program starts at 14.5 V.
               Dim battery = Cells(welmeLin.My.MyProject.Forms.frmData)("Battery").Value.ToString()
               Assert.InRange(CSng(battery.Replace(" V", "")), 13.5!, 14.1!)
               ' Status bits 0x03 and 0x05 of the packet: a running unit with a valid configuration.
               Dim status = Cells(welmeLin.My.MyProject.Forms.frmStatus)
               Assert.Equal("Valid", status("Configuration").Value)
               Assert.Equal("Found", status("Co-Processor").Value)
               Assert.Equal("Valid", status("State").Value)
               Assert.Equal("No", status("Reboot").Value)
               ' No input is on in the stand-in's packet.
               Dim inputs = welmeLin.My.MyProject.Forms.frmInputDiagnostics.Controls.OfType(Of DataGridView)().First()
               For row = 1 To 7
                   Assert.Equal("Off", inputs(1, row).Value)
                   Assert.Equal(0.0.ToString("F1") & " Hz", inputs(3, row).Value)
               Next
           End Sub)
        Assert.Empty(App.Errors)
    End Sub

    <Fact>
    Public Sub CanBusAndDataExpanderSendWhatIsEdited()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Ui(Sub()
               Main.menuCanBus.PerformClick()
               ' The first list is the bus rate.
               Dim rate = welmeLin.My.MyProject.Forms.frmCanBus.Controls.OfType(Of welmeLin.MyComboBox)().First()
               rate.SelectedIndex = If(rate.SelectedIndex = 1, 2, 1)
               Assert.Equal(rate.SelectedIndex, CInt(Ecu.Sent(&H1E).Last()(6 + 59)))

               Main.menuDataExpanderSetup.PerformClick()
               Dim grid = welmeLin.My.MyProject.Forms.frmDataExpander.Controls.OfType(Of DataGridView)().First()
               grid.CurrentCell = grid(2, 0)   ' offset of DE #1
               grid.BeginEdit(True)
               grid.EditingControl.Text = "1.5"
               grid.EndEdit()
           End Sub)
        ' Entry 1 goes out as an 8-byte name, the scale, then the offset.
        Assert.Equal(BitConverter.GetBytes(1.5!), Ecu.Sent(&H54).Last().Skip(6 + 12).Take(4).ToArray())
        WaitForPolls()
        ' The stand-in's expander inputs read 0 V, so the value is the offset.
        Assert.Equal(1.5!.ToString("F2"), Ui(Function() welmeLin.My.MyProject.Forms.frmDataExpander.Controls.OfType(Of DataGridView)().First()(4, 0).Value))
        Assert.Empty(App.Errors)
    End Sub

    <Fact>
    Public Sub ChannelSelectionSendsTheSaveList()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        App.OnDialog = Function(f)
                           Dim list = f.Controls.OfType(Of CheckedListBox)().FirstOrDefault()
                           If list Is Nothing Then Return False
                           list.SetItemChecked(list.Items.IndexOf("Battery Volt"), False)
                           list.SetItemChecked(list.Items.IndexOf("Battery Volt"), True)
                           CType(f.AcceptButton, Button).PerformClick()
                           Return True
                       End Function
        Try
            Ui(Sub()
                   Main.menuDataAcq.PerformClick()
                   welmeLin.My.MyProject.Forms.frmDataAcquisition.ChannelButton.PerformClick()
               End Sub)
        Finally
            App.OnDialog = Nothing
        End Try
        ' Battery Volt is channel 12: bit 0x10 of save-list byte 1, sent when the dialog closes,
        ' and the log is erased for the new channels.
        Assert.Equal(&H10, Ecu.Sent(&H1E).Last()(6 + 132) And &H10)
        Assert.NotEmpty(Ecu.Sent(&HA2))
        Assert.Empty(App.Errors)
    End Sub

    <Fact>
    Public Sub InjectorDialogKeepsOneInjectorOnWhileOpen()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Ui(Sub()
               Main.MenuOutputDiagnostics.PerformClick()
               ' The harness closes the dialog as soon as it is shown.
               welmeLin.My.MyProject.Forms.frmOutputDiagnostics.injectorCheckBox(2).Checked = True
           End Sub)
        ' testInjectors: injector 3 on when the dialog is shown, off when it closes.
        Dim sent = Ecu.Sent(&H4C)
        Assert.Equal(New Byte() {3, 1}, {sent(sent.Count - 2)(6), sent(sent.Count - 2)(9)})
        Assert.Equal(New Byte() {3, 0}, {sent.Last()(6), sent.Last()(9)})
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Diagnostics › Output: firing digital output #3 sends it, and once its time is up (Timer1's
    ''' turnAllOff) the ECU's status leaves its box enabled with no over-current message.
    ''' </summary>
    <Fact>
    Public Sub DigitalOutputFiresWithNoOverCurrent()
        Online()
        Dim fires = Ecu.Sent(&H2E).Count
        Dim boxEnabled = Ui(Function()
                                Main.MenuOutputDiagnostics.PerformClick()
                                With Forms.frmOutputDiagnostics
                                    .digitalOutputbutton(2).PerformClick()
                                    .turnAllOff()
                                    Return .digitalOutputCheck(2).Enabled
                                End With
                            End Function)
        Assert.True(Ecu.Sent(&H2E).Count > fires, "nothing fired")
        Assert.True(boxEnabled, "output #3 locked out")
        Assert.DoesNotContain(App.Messages, Function(m) m.Contains("Over Current"))
        Assert.Empty(App.Errors)
    End Sub

    <Fact>
    Public Sub ConfigurationErrorShowsFrmConfigUntilMended()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        ' checkForConfigErrors works only while its flag is set; nothing in the program sets it yet.
        Dim shown = Ui(Function()
                           welmeLin.frmGlobal.okToCheckForErrorsFlag = True
                           ' A packet whose co-processor reports the configuration invalid.
                           welmeLin.frmGlobal.realTimeData.p2SystemStatus = &H4
                           welmeLin.frmGlobal.checkForConfigErrors()
                           Dim config = welmeLin.My.MyProject.Forms.frmConfig
                           Return If(config.Visible, config.Controls.OfType(Of Label)().First().Text, "")
                       End Function)
        Assert.Contains("Invalid Configuration", shown)
        ' The stand-in's next packets report it valid again.
        WaitForPolls()
        Assert.False(Ui(Function()
                            welmeLin.frmGlobal.checkForConfigErrors()
                            welmeLin.frmGlobal.okToCheckForErrorsFlag = False
                            Return welmeLin.My.MyProject.Forms.frmConfig.Visible
                        End Function))
    End Sub
End Class
