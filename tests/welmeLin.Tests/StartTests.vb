Public Class StartTests
    ''' <summary>
    ''' With no ECU, the program starts from My.Application to frmMain as the MDI window and stays
    ''' offline after the user declines the search.
    ''' </summary>
    <Fact>
    Public Sub ProgramStartsToFrmMainOffline()
        App.Stop()
        Ecu.Stop()
        App.Answers.Enqueue(welmeLin.myMsgBoxAnswer.No)
        App.Start()
        Assert.True(Ui(Function() Main.IsMdiContainer))
        Assert.False(Ui(Function() welmeLin.frmGlobal.ecuOnline))
        Assert.Contains("Search for ECU?", App.Messages)
        Assert.Empty(App.Errors)
    End Sub
End Class
