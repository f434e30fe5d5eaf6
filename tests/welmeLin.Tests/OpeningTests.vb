''' <summary>
''' Windows of frmMain's menus that open, online against the stand-in, and show what it sends.
''' </summary>
Public Class OpeningTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        If App.MainForm Is Nothing Then Return
        Ui(Sub()
               With welmeLin.My.MyProject.Forms
                   For Each window As Form In {.frmTriggerDiagnostics, .frmVvc}
                       If window.Visible Then window.Close()
                   Next
               End With
           End Sub)
    End Sub

    ''' <summary>
    ''' Diagnostics › Trigger/Sync opens, and its Get draws the stand-in's capture: the grid reads
    ''' the wheel's tooth and the rpm at the two cursors. An auto trigger clicked twice is off again.
    ''' </summary>
    <Fact>
    Public Sub TriggerSyncOpensAndShowsACapture()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Ui(Sub() Main.MenuTriggerDiagnostics.PerformClick())
        Dim window = Ui(Function() welmeLin.My.MyProject.Forms.frmTriggerDiagnostics)
        Assert.True(Ui(Function() window.Visible))
        Ui(Sub() window.menuGet.PerformClick())
        ' Cursor A and B sit on samples 359 and 790, both on the stand-in's tooth 35.
        Assert.Equal({"35", "35"}, Ui(Function() {window.Grid(1, 23).Value, window.Grid(2, 23).Value}))
        Assert.InRange(Ui(Function() CInt(window.Grid(1, 24).Value)), 500, 3500)
        ' An auto trigger clicked again is cancelled: nothing is left armed.
        For Each item In {window.menuAutoTrigger, window.menuAutoTriggerError}
            Assert.Equal(0, Ui(Function()
                                   item.PerformClick()
                                   item.PerformClick()
                                   Return CInt(window.armedType)
                               End Function))
        Next
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Tuning › Variable Valve Control opens with its four cams' angle tables, and Find ECU, which
    ''' sets up the open windows again, keeps it so.
    ''' </summary>
    <Fact>
    Public Sub VariableValveControlOpensAlsoAfterFindEcu()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Ui(Sub() Main.menuVvc.PerformClick())
        Assert.True(Ecu.Connect())
        Dim tables = Ui(Function() welmeLin.My.MyProject.Forms.frmVvc.Controls.OfType(Of TabControl)().Single().TabPages.Cast(Of TabPage)().Count())
        Assert.Equal(4, tables)
        Assert.Empty(App.Errors)
    End Sub
End Class
