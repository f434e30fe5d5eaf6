''' <summary>
''' frmMain's toolbar add, subtract, multiply and smooth acting on frmComp and frmFuelAngle while
''' that form has focus (frmMain.5.vb AddMultiply and Smooth, the forms' ModifyGrid and Smooth).
''' </summary>
Public Class ToolbarTests
    ''' <summary>
    ''' Only the selected columns of the grid that has focus change, each operation sends the
    ''' tables once, and with nothing selected nothing changes or is sent.
    ''' </summary>
    <Fact>
    Public Sub CompToolbarChangesTheSelectedColumnsOfTheFocusedGrid()
        Online()
        Dim writes = Ecu.Sent(&H1F).Count
        Dim battery = Ui(Function()
                             Main.MenuAWBcomp.PerformClick()
                             Dim grids = Find(Of welmeLin.MyOtherDataGridView)(Forms.frmComp)
                             Find(Of CheckBox)(Forms.frmComp)(0).Checked = True
                             With welmeLin.frmGlobal.engineData
                                 ' Battery 1.00 ms everywhere but 4.00 ms at 5 V; barometer fuel 100 %.
                                 For i = 0 To 16
                                     .batteryFuelCompArray(i) = If(i = 5, 400, 100)
                                     .baroFuelCompArray(i) = 1000
                                 Next
                                 Forms.frmComp.setupGrids()
                                 ' A cell selected in the barometer grid is left alone: only the focused grid changes.
                                 grids(1)(2, 0).Selected = True
                                 Focus(grids(0))
                                 For col = 2 To 5
                                     grids(0)(col, 0).Selected = True
                                 Next
                                 Toolbar("0.5", Main.ToolStripAddButton)
                                 Toolbar("2", Main.ToolStripMultButton)
                                 Main.ToolStripSmoothButton.PerformClick()
                                 ' Dividing by 0 leaves the cells as they are.
                                 Toolbar("0", Main.ToolStripDivideButton)
                                 Assert.Equal(1000US, .baroFuelCompArray(2))
                                 grids(0).ClearSelection()
                                 Toolbar("0.5", Main.ToolStripAddButton)
                                 Return .batteryFuelCompArray.Skip(1).Take(6).ToArray()
                             End With
                         End Function)
        ' Add: 1.50, 1.50, 1.50, 4.50; multiply: 3, 3, 3, 9; smooth: a line from 3 to 9.
        Assert.Equal(New UShort() {100, 300, 500, 700, 900, 100}, battery)
        Assert.Equal(writes + 4, Ecu.Sent(&H1F).Count)
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Angles stay inside 0 to 720 degrees, and smoothing a single column changes nothing.
    ''' </summary>
    <Fact>
    Public Sub FuelAngleToolbarKeepsAnglesInsideTheCycle()
        Online()
        Dim writes = Ecu.Sent(&H2D).Count
        Dim angles = Ui(Function()
                            Main.menuFuelAngle.PerformClick()
                            Dim grid = Find(Of welmeLin.MyOtherDataGridView)(Forms.frmFuelAngle)(0)
                            With welmeLin.frmGlobal.engineData
                                ' 100 degrees in columns 0-5 but 400 in column 3.
                                For i = 0 To 5
                                    .fuelAngleArray(i) = If(i = 3, 4000, 1000)
                                Next
                                Forms.frmFuelAngle.setupGrids()
                                Focus(grid)
                                grid(4, 0).Selected = True
                                Main.ToolStripSmoothButton.PerformClick()
                                grid.ClearSelection()
                                For col = 0 To 3
                                    grid(col, 0).Selected = True
                                Next
                                Main.ToolStripSmoothButton.PerformClick()
                                Toolbar("400", Main.ToolStripAddButton)
                                Dim added = .fuelAngleArray.Take(5).ToArray()
                                Toolbar("1000", Main.ToolStripSubButton)
                                Return added.Concat(.fuelAngleArray.Take(5)).ToArray()
                            End With
                        End Function)
        ' Smooth: 100, 200, 300, 400; add 400: 500, 600, 700, 720 (held); subtract 1000: all 0.
        Assert.Equal(New Short() {5000, 6000, 7000, 7200, 1000, 0, 0, 0, 0, 1000}, angles)
        Assert.Equal(writes + 3, Ecu.Sent(&H2D).Count)
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>Gives the form with the grid focus, as a click into the grid would.</summary>
    Private Shared Sub Focus(ByVal grid As DataGridView)
        Activate(grid.FindForm())
        Assert.True(grid.Focus())
        grid.ClearSelection()
    End Sub

    ''' <summary>Types a step into the toolbar box the button uses and clicks the button.</summary>
    Private Shared Sub Toolbar(ByVal text As String, ByVal button As ToolStripButton)
        If button Is Main.ToolStripAddButton Or button Is Main.ToolStripSubButton Then
            Main.ToolStripAddSubText.Text = text
        Else
            Main.ToolStripMultDivideText.Text = text
        End If
        button.PerformClick()
    End Sub
End Class
