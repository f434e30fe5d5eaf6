''' <summary>
''' frmMain's and Setup Engine's work against the stand-in ECU: saving, the enables, and the
''' real-time refresh of the open windows.
''' </summary>
Public Class OnlineTests
    ''' <summary>Tuning › Save Settings to ECU sends the save command and reports the ECU's reply.</summary>
    <Fact>
    Public Sub SaveSettingsReachesTheEcu()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Ui(Sub() Main.MenuSaveEcuData.PerformClick())
        Assert.NotEmpty(Ecu.Sent(&H32))
        Assert.Equal("Settings Saved to ECU", App.Messages.Last())
    End Sub

    ''' <summary>
    ''' An enable ticked in Setup Engine is stored in engineData and written to the ECU; after a
    ''' restart the new Setup Engine, set up from what the ECU gives back, shows it ticked.
    ''' </summary>
    <Fact>
    Public Sub TickedEnablesShowAgainInSetupEngine()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Ui(Sub() Main.MenuSetup.PerformClick())
        Ui(Sub()
               Enable("Fuel Enables ", "Battery Compensation").Checked = True
               Enable("Ignition Enables ", "Ignition").Checked = True
           End Sub)
        Assert.Equal(1, CInt(Ui(Function() welmeLin.frmGlobal.engineData.fuelCompBatteryEnable)))
        Assert.Equal(1, CInt(Ui(Function() welmeLin.frmGlobal.engineData.ignitionEnable)))
        ' The setup block (command 30) carries them at block offsets 41 and 45.
        Dim block = Ecu.Sent(&H1E).Last()
        Assert.Equal({1, 1}, {CInt(block(6 + 41)), CInt(block(6 + 45))})

        App.Restart()
        Assert.True(Ecu.Connect())
        Ui(Sub() Main.MenuSetup.PerformClick())
        Assert.Equal({"Battery Compensation", "Ignition"}, Ui(Function() Ticked()))
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Setup Engine's Cylinder Pairing offers one pairing for each two cylinders, and one for the
    ''' odd cylinder of five.
    ''' </summary>
    <Fact>
    Public Sub CylinderPairingOffersAPairingForTheOddCylinder()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Dim pairings As Integer
        App.OnDialog = Answer(Of welmeLin.frmCylinderPairing)(
            Sub(f)
                pairings = Field(Of Label())(f, "myLabel").Skip(1).Take(4).Count(Function(l) CInt(l.Tag) = 1)
                f.Close()
            End Sub)
        Try
            Ui(Sub()
                   Main.MenuSetup.PerformClick()
                   welmeLin.frmGlobal.numberOfCoilsAndInjectors = 5
                   CType(Forms.frmSetup.tdcTab.Parent, TabControl).SelectedTab = Forms.frmSetup.tdcTab
                   Field(Of Button)(Forms.frmSetup, "cylinderOrderButton").PerformClick()
                   Forms.frmSetup.Close()
               End Sub)
        Finally
            App.OnDialog = Nothing
        End Try
        Assert.Equal(3, pairings)
    End Sub

    ''' <summary>
    ''' Timer1 polls the real-time packet and updateWindows refreshes the open Engine Data window:
    ''' its RPM shows the rpm of the latest packet, which moves as the engine runs.
    ''' </summary>
    <Fact>
    Public Sub OpenWindowShowsTheLiveRpm()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Ui(Sub() Main.menuDisplay0.PerformClick())
        Dim first = ShownRpm()
        Dim deadline = DateTime.Now.AddSeconds(5)
        While ShownRpm() = first AndAlso DateTime.Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Assert.NotEqual(first, ShownRpm())
        Ui(Sub() Assert.Equal(Format(welmeLin.frmGlobal.realTimeData.rpm.cal, "F0"), ShownRpm()))
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>The value beside "RPM" in the Engine Data window.</summary>
    Private Shared Function ShownRpm() As String
        Return Ui(Function()
                      Dim grid = Main.frmDisplayArray(0).Controls.OfType(Of DataGridView)().Single()
                      Dim name = grid.Rows.Cast(Of DataGridViewRow)().SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)()).First(Function(c) CStr(c.Value) = "RPM")
                      Return CStr(grid(name.ColumnIndex + 1, name.RowIndex).Value)
                  End Function)
    End Function

    ''' <summary>The enable box of Setup Engine with that text, in the frame with that title.</summary>
    Private Shared Function Enable(ByVal frame As String, ByVal text As String) As CheckBox
        Return Frames().First(Function(f) f.Text = frame).Controls.OfType(Of CheckBox)().First(Function(c) c.Text = text)
    End Function

    ''' <summary>The texts of the ticked enable boxes of Setup Engine.</summary>
    Private Shared Function Ticked() As String()
        Return Frames().Where(Function(f) f.Text.EndsWith("Enables ")).SelectMany(Function(f) f.Controls.OfType(Of CheckBox)()).
            Where(Function(c) c.Checked).Select(Function(c) c.Text).ToArray()
    End Function

    Private Shared Function Frames() As IEnumerable(Of welmeLin.MyFrameBox)
        Dim setup = welmeLin.My.MyProject.Forms.frmSetup
        Return setup.EnableTab.Controls.OfType(Of welmeLin.MyFrameBox)()
    End Function
End Class
