Public Class StartTests
    <Fact>
    Public Sub ProgramStartsToFrmMainOffline()
        App.Start()
        Assert.True(Ui(Function() Main.IsMdiContainer))
        Assert.False(Ui(Function() welmeLin.frmGlobal.ecuOnline))
        Assert.Empty(App.Errors)
        Console.WriteLine(String.Join(" | ", App.Messages) & " // " & String.Join(",", App.Dialogs))
    End Sub
End Class
