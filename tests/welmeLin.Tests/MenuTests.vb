Public Class MenuTests
    ''' <summary>
    ''' frmMain's menu items and toolbar buttons, as the program builds them, do their work: one of
    ''' each kind (opens a form, sends a command, shows a message, closes the program).
    ''' </summary>
    <Fact>
    Public Sub EachKindOfMenuItemDoesItsWork()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Ui(Sub() Main.MenuFuel.PerformClick())
        Assert.True(Ui(Function() Main.frmFuelGrid.Visible))
        Ui(Sub() Main.IgnitionButton.PerformClick())
        Assert.True(Ui(Function() Main.frmIgnitionGrid.Visible))
        Ui(Sub() Main.MenuStopEngine.PerformClick())
        Assert.NotEmpty(Ecu.Sent(&H2F))
        App.Messages.Clear()
        Ui(Sub() Main.AboutToolStripMenuItem.PerformClick())
        Assert.Contains(App.Messages, Function(m) m.Contains(welmeLin.frmGlobal.versionString))
        Dim form As Form = App.MainForm
        Ui(Sub() Main.ExitToolStripMenuItem.PerformClick())
        Assert.True(form.IsDisposed)
        App.Restart()
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' The csv export, then the csv import of File › Import › Fuel Table from csv (sent to the ECU
    ''' and read back), gives the same table and axes; a csv with a cell that is no number, or with a
    ''' load label that the export does not write, leaves them as they were.
    ''' </summary>
    <Fact>
    Public Sub FuelTableExportedToCsvComesBackOnImport()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        Dim expected = Ui(Function()
                              With welmeLin.frmGlobal.arrayData
                                  For c As Integer = 0 To UBound(.fuel.raw, 1)
                                      .rpmArray(c) = CUShort(500 + 250 * c)
                                      For r As Integer = 0 To UBound(.fuel.raw, 2)
                                          .loadArray(r) = CUShort(40 * r)
                                          .fuel.raw(c, r) = CUShort((c * 10 + r) Mod 256)
                                      Next
                                  Next
                                  .fuel.raw(0, 0) = 255
                                  Return {.fuel.raw.Clone(), .rpmArray.Clone(), .loadArray.Clone()}
                              End With
                          End Function)
        ' Mono's file dialog hangs now and then under Xvfb, so the test starts where the two menu
        ' handlers go once their dialog has given the file.
        Dim import As Action = Sub() Ui(Sub() GetType(welmeLin.frmMain).GetMethod("ImportDataFromCsvFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main, New Object() {file, CByte(1)}))
        Dim current As Func(Of Object) = Function() Ui(Function() New Object() {welmeLin.frmGlobal.arrayData.fuel.raw, welmeLin.frmGlobal.arrayData.rpmArray, welmeLin.frmGlobal.arrayData.loadArray})
        Try
            Ui(Sub() Main.ExportDataToCsvFile(file, 1))
            Ui(Sub() Array.Clear(welmeLin.frmGlobal.arrayData.fuel.raw, 0, welmeLin.frmGlobal.arrayData.fuel.raw.Length))
            App.Messages.Clear()
            import()
            Assert.Contains("Send Data to ECU?", App.Messages)
            Assert.True(Ui(Function() welmeLin.frmGlobal.ecuOnline))
            Assert.Equal(expected, current())

            Dim lines = IO.File.ReadAllLines(file)
            lines(3) = lines(3).Substring(0, lines(3).LastIndexOf(","c) + 1) & "abc"
            IO.File.WriteAllLines(file, lines)
            App.Messages.Clear()
            import()
            Assert.StartsWith("File Error!", App.Messages.First())
            Assert.Equal(expected, current())

            ' A load axis label the export never writes is refused too, not read as an empty axis.
            Ui(Sub() Main.ExportDataToCsvFile(file, 1))
            lines = IO.File.ReadAllLines(file)
            lines(1) = lines(1).ToLower()
            IO.File.WriteAllLines(file, lines)
            App.Messages.Clear()
            import()
            Assert.Equal("File format Error!", App.Messages.First())
            Assert.Equal(expected, current())
        Finally
            IO.File.Delete(file)
        End Try
        Assert.Empty(App.Errors)
    End Sub
End Class
