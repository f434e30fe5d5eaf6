''' <summary>
''' A table written through its grid reaches the stand-in and comes back with the next Find ECU;
''' the tables' grids show their cells, and Table Setup closes as a dialog.
''' </summary>
Public Class TableTests
    <Fact>
    Public Sub FuelCellWrittenIsReadBackByFindEcu()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Dim raw = Ui(Function()
                         Main.MenuFuel.PerformClick()
                         Dim grid = Main.frmFuelGrid.Grid
                         grid.CurrentCell = grid(3, 2)
                         grid.BeginEdit(True)
                         grid.EditingControl.Text = "2.5"
                         grid.EndEdit()
                         Return welmeLin.frmGlobal.arrayData.fuel.raw(3, 2)
                     End Function)
        Assert.Equal(Ui(Function() welmeLin.frmGlobal.FuelTimeToEcuUnits(2.5!)), raw)
        ' Rows 2-2, columns 3-3, then the cell.
        Assert.Equal(New Byte() {2, 2, 3, 3, raw}, Ecu.Sent(&H14).Last().Skip(6).ToArray())
        ' Forget the cell, so only the stand-in can give it back.
        Ui(Sub() welmeLin.frmGlobal.arrayData.fuel.raw(3, 2) = 0)
        Assert.True(Ecu.Connect())
        Assert.Equal(raw, Ui(Function() welmeLin.frmGlobal.arrayData.fuel.raw(3, 2)))
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Launch Control's one-row grids show their row whole, with no header strip; the fuel table
    ''' and Accel/Decel keep their headers.
    ''' </summary>
    <Fact>
    Public Sub OneRowGridsShowTheirRowAndTablesKeepTheirHeaders()
        App.Start()
        Dim shown = Ui(Function()
                           Main.menuLaunchControl.PerformClick()
                           Main.MenuAccelComp.PerformClick()
                           Main.MenuFuel.PerformClick()
                           Dim rows = Field(Of welmeLin.simpleGrid())(Forms.frmLaunchControl, "myGrid").Take(3).Select(Function(g) g.DisplayedRowCount(False)).ToArray()
                           Dim headers = {Main.frmFuelGrid.Grid.ColumnHeadersVisible, Find(Of welmeLin.MyOtherDataGridView)(Forms.frmAccel)(0).RowHeadersVisible}
                           Forms.frmLaunchControl.Close()
                           Forms.frmAccel.Close()
                           Return {rows, headers}
                       End Function)
        Assert.Equal(New Integer() {1, 1, 1}, shown(0))
        Assert.Equal({True, True}, shown(1))
    End Sub

    ''' <summary>
    ''' Engine › Setup Tables, closed by its apply button and then as by its title bar, leaves the
    ''' main window enabled each time.
    ''' </summary>
    <Fact>
    Public Sub TableSetupClosedLeavesTheProgramEnabled()
        App.Start()
        Dim enabled As New List(Of Boolean)
        Try
            For Each close As Action(Of welmeLin.frmTables) In {Sub(f) Field(Of Button())(f, "myButton")(0).PerformClick(), Sub(f) f.Close()}
                App.OnDialog = Answer(close)
                enabled.Add(Ui(Function()
                                   Main.MenuSetupTables.PerformClick()
                                   Return Main.Enabled
                               End Function))
            Next
        Finally
            App.OnDialog = Nothing
        End Try
        Assert.Equal({True, True}, enabled)
    End Sub
End Class
