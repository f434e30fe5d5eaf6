''' <summary>
''' What the program keeps from one run to the next: the settings file frmMain writes when it
''' closes and reads when it starts, and the windows SetupAllWindows reopens from it.
''' </summary>
Public Class RestartTests
    ''' <summary>
    ''' Engine Data (slot 72) and Data Display B (slot 74), open when the program closes, reopen as
    ''' themselves; Data Display A, closed by the user, stays closed.
    ''' </summary>
    <Fact>
    Public Sub OpenWindowsReopenAsThemselvesAfterARestart()
        App.Start()
        Ui(Sub()
               For Each display In Main.frmDisplayArray
                   If display.Visible Then display.Close()
               Next
               Main.menuDisplay0.PerformClick()
               Main.menuDisplay2.PerformClick()
           End Sub)
        Restart()
        Assert.Equal({True, False, True}, Ui(Function() Main.frmDisplayArray.Select(Function(d) d.Visible).ToArray()))
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' A setting the user changes (no splash screen at start, unticked on the splash screen itself)
    ''' is written when the program closes and read back at the next start.
    ''' </summary>
    <Fact>
    Public Sub ClosingWritesTheSettingsTheNextStartReads()
        App.Start()
        Ui(Sub() Main.menuResetStartup.PerformClick())
        App.OnDialog = Function(f)
                           Dim splash = TryCast(f, welmeLin.frmSplash)
                           If splash Is Nothing Then Return False
                           App.Dialogs.Add(splash.Name)
                           splash.CheckBox1.Checked = False
                           splash.Close()
                           Return True
                       End Function
        Try
            App.Dialogs.Clear()
            Restart()
            Assert.Contains("frmSplash", App.Dialogs)
            App.Dialogs.Clear()
            Restart()
            Assert.DoesNotContain("frmSplash", App.Dialogs)
        Finally
            App.OnDialog = Nothing
        End Try
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>Restarts declining the search for an ECU, so the failed search leaves nothing behind.</summary>
    Private Shared Sub Restart()
        App.Answers.Enqueue(welmeLin.myMsgBoxAnswer.No)
        App.Restart()
    End Sub
End Class
