''' <summary>
''' The rules of the custom controls (src/MyControls.vb) as the forms that use them rest on them.
''' </summary>
Public Class ControlTests
    ''' <summary>
    ''' CAN Bus reads myValue in its LostFocus handler, Extra reads SingleValue: both get the typed
    ''' number, held to the box's range (0-255, 0-65535), when the box is left.
    ''' </summary>
    <Fact>
    Public Sub NumberBoxTakesItsValueInRangeOnLeaving()
        App.Start()
        Ui(Sub() Main.menuCanBus.PerformClick())
        Dim mapping = Ui(Function() All(Of welmeLin.MyTextBox)(welmeLin.My.MyProject.Forms.frmCanBus).First(Function(b) CInt(b.Tag) = 1))
        TypeAndLeave(mapping, "300")
        Assert.Equal(255, CInt(Ui(Function() welmeLin.frmGlobal.engineData.canBusChannelMapping(0))))
        Assert.Equal("255", Ui(Function() mapping.Text))
        TypeAndLeave(mapping, "12")
        Assert.Equal(12, CInt(Ui(Function() welmeLin.frmGlobal.engineData.canBusChannelMapping(0))))

        Ui(Sub() Main.menuExtra.PerformClick())
        Dim spare = Ui(Function() All(Of welmeLin.MyTextBox)(welmeLin.My.MyProject.Forms.frmExtra).First(Function(b) b.myMinValue = 0 AndAlso CInt(b.Tag) = 0))
        TypeAndLeave(spare, "70000")
        Assert.Equal(65535, CInt(Ui(Function() welmeLin.frmGlobal.engineData.UIextraS(0))))
        TypeAndLeave(spare, "-5")
        Assert.Equal(0, CInt(Ui(Function() welmeLin.frmGlobal.engineData.UIextraS(0))))
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Accel/Decel's CellEndEdit stores the cell unless Esc cancelled the edit: Esc leaves the table
    ''' as it was, and the next edit, no longer flagged, is stored.
    ''' </summary>
    <Fact>
    Public Sub EscCancelsAGridEditUntilTheNextEdit()
        App.Start()
        Ui(Sub() Main.MenuAccelComp.PerformClick())
        Dim form As Form = Ui(Function() welmeLin.My.MyProject.Forms.frmAccel)
        Dim grid = Ui(Function() All(Of welmeLin.MyOtherDataGridView)(form).Single())
        Ui(Sub() All(Of CheckBox)(form).First(Function(c) c.Text = "Enable Accel").Checked = True)
        Dim before As Short = Ui(Function() welmeLin.frmGlobal.engineData.accelBaseArray(2))

        Edit(grid, "77")
        Ui(Sub()
               Dim keyDown As Message = Message.Create(grid.EditingControl.Handle, &H100, New IntPtr(Keys.Escape), IntPtr.Zero)
               grid.EditingControl.PreProcessMessage(keyDown)
           End Sub)
        Assert.False(Ui(Function() grid.IsCurrentCellInEditMode))
        Assert.True(Ui(Function() grid.myEscKeyPressedFlag))
        Assert.Equal(before, Ui(Function() welmeLin.frmGlobal.engineData.accelBaseArray(2)))

        Edit(grid, "77")
        Ui(Sub() grid.EndEdit())
        Assert.Equal(77.0F, Ui(Function() welmeLin.frmGlobal.EcuUnitsToPercent(welmeLin.frmGlobal.engineData.accelBaseArray(2))), 1)
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' The fuel grid's Enable Fuel tool-strip check: Checked set by the program (Setup Engine's Fuel
    ''' box refreshing the grid) shows in the hosted CheckBox, and a click on that box reaches the
    ''' grid's CheckedChanged handler, which stores the enable.
    ''' </summary>
    <Fact>
    Public Sub ToolStripCheckBoxPassesCheckedThroughToItsBox()
        App.Start()
        Ui(Sub() Main.MenuFuel.PerformClick())
        Ui(Sub() Main.MenuSetup.PerformClick())
        Dim box = Ui(Function() CType(Main.frmFuelGrid.MenuStrip1.Items.OfType(Of welmeLin.MyToolStripCheckBox)().Single().Control, CheckBox))
        Dim setupFuel = Ui(Function() All(Of CheckBox)(welmeLin.My.MyProject.Forms.frmSetup).First(Function(c) c.Text = "Fuel"))

        Dim state = Not Ui(Function() setupFuel.Checked)
        Ui(Sub() setupFuel.Checked = state)
        Assert.Equal(state, Ui(Function() box.Checked))
        Ui(Sub() box.Checked = Not state)
        Assert.Equal(If(state, 0, 1), CInt(Ui(Function() welmeLin.frmGlobal.engineData.fuelEnable)))
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>Starts an edit of the accel percentage at point 3 and types the text.</summary>
    Private Shared Sub Edit(ByVal grid As DataGridView, ByVal text As String)
        Ui(Sub()
               grid.FindForm().Activate()
               grid.Focus()
               grid.CurrentCell = grid(2, 1)
               Assert.True(grid.BeginEdit(True), "the cell takes no edit")
               grid.EditingControl.Text = text
           End Sub)
    End Sub

    ''' <summary>The controls of a type on a form, at any depth.</summary>
    Private Shared Function All(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found = parent.Controls.OfType(Of T)().ToList()
        For Each child As Control In parent.Controls
            found.AddRange(All(Of T)(child))
        Next
        Return found
    End Function

    ''' <summary>Focuses the box, types the text and moves the focus to the form's next control.</summary>
    Private Shared Sub TypeAndLeave(ByVal box As welmeLin.MyTextBox, ByVal text As String)
        Ui(Sub()
               box.FindForm().Activate()
               Assert.True(box.Focus(), "the box takes no focus")
               box.Text = text
               box.FindForm().SelectNextControl(box, True, True, True, True)
               Assert.False(box.Focused)
           End Sub)
    End Sub
End Class
