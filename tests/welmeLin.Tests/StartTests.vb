Public Class StartTests
    <Fact>
    Public Sub ProgramStartsToFrmMainOffline()
        App.Start()
        Assert.True(Ui(Function() Main.IsMdiContainer))
        Assert.False(Ui(Function() welmeLin.frmGlobal.ecuOnline))
        Assert.Empty(App.Errors)
    End Sub
End Class
