''' <summary>
''' Data Acquisition › Setup and Control: its buttons send their commands to the stand-in, and
''' Get File downloads the stand-in's log and decodes it to csv.
''' </summary>
Public Class DataAcquisitionTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        WindowTests.CloseWindows()
    End Sub

    <Fact>
    Public Sub ButtonsSendTheirCommands()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Ui(Sub()
               Main.menuDataAcq.PerformClick()
               With welmeLin.My.MyProject.Forms.frmDataAcquisition
                   .GetDirectoryButton.PerformClick()
                   .StartButton.PerformClick()
                   .eraseButton.PerformClick()
                   ' New hides Bulk Erase; shown, it is clicked like the others.
                   .BulkButton.Visible = True
                   .BulkButton.PerformClick()
               End With
           End Sub)
        ' Directory, start/stop, erase, bulk erase.
        For Each command As Byte In New Byte() {&HA0, &HA4, &HA2, &HA5}
            Assert.NotEmpty(Ecu.Sent(command))
        Next
        Assert.Empty(App.Errors)
    End Sub

    <Fact>
    Public Sub GetFileDownloadsAndDecodesTheLog()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        ' Windows that earlier tests left open would keep Get File's DoEvents busy on one CPU.
        Ui(Sub()
               For Each window In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot App.MainForm).ToList()
                   window.Close()
               Next
           End Sub)
        ' Let the stand-in record a few pages.
        Threading.Thread.Sleep(3000)
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
        IO.Directory.CreateDirectory(folder)
        welmeLin.frmGlobal.directoryForCsv = folder
        ' Mono's save dialog: type the name and click Save.
        App.OnDialog = Function(f)
                           Dim controls = AllControls(f)
                           controls.First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.Text = "").Text = "log.csv"
                           CType(controls.First(Function(c) TypeOf c Is Button AndAlso c.Text = "Save"), Button).PerformClick()
                           Return True
                       End Function
        Try
            Ui(Sub()
                   Main.menuDataAcq.PerformClick()
                   welmeLin.My.MyProject.Forms.frmDataAcquisition.Controls.OfType(Of Control)().
                       SelectMany(Function(c) c.Controls.OfType(Of Button)()).First(Function(b) b.Text = "Get File").PerformClick()
               End Sub)
        Finally
            App.OnDialog = Nothing
        End Try
        Dim lines = IO.File.ReadAllLines(IO.Path.Combine(folder, "log.csv"))
        IO.Directory.Delete(folder, True)
        Assert.Equal("Time (sec),RPM,Air Temp (F),Coolant Temp (F),TPS (%),MAP (psi),", lines(0))
        ' Samples 0.1 s apart with the stand-in's rpm, over more than one page of 21.
        Assert.True(lines.Length > 22)
        Assert.Equal({Format(0, "0.000"), Format(0.1, "0.000")}, {lines(1).Split(","c)(0), lines(2).Split(","c)(0)})
        Assert.Equal(Format(2.1, "0.000"), lines(22).Split(","c)(0))
        Assert.InRange(CInt(lines(1).Split(","c)(1)), 500, 3500)
        Assert.Empty(App.Errors)
    End Sub

    Private Shared Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function
End Class
