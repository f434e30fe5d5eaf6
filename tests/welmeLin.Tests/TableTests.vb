''' <summary>
''' A table written through its grid reaches the stand-in and comes back with the next Find ECU.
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
End Class
