Public Class EcuTests
    <Fact>
    Public Sub FindEcuLoadsTheDataFromTheStandIn()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        ' The fuel, ignition and target lambda tables, the extra array and the real-time packet.
        For Each command As Byte In New Byte() {&H4, &H5, &H6, &HE, &HA}
            Assert.NotEmpty(Ecu.Sent(command))
        Next
        Assert.Empty(App.Errors)
    End Sub

    <Fact>
    Public Sub VersionCheckRefusesAnotherVersion()
        Ecu.Start()
        Ecu.Stub.Version = New Byte() {3, 6, 2, 0}
        Assert.False(Ecu.Connect())
        Assert.True(Ui(Function() welmeLin.frmGlobal.incorrectVersionModeFlag))
        Assert.Contains(App.Messages, Function(m) m.Contains("Incorrect Version!"))
    End Sub
End Class
