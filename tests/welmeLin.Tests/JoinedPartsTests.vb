''' <summary>
''' Parts of frmMain's toolbar and menus, run as frmMain joins them: the marker buttons, Anti-Lag
''' Control, System Diagnostics, Channel Selection, the help items and the viewer.
''' </summary>
Public Class JoinedPartsTests
    ''' <summary>
    ''' Marker #3 colours the selected cells of the focused fuel table and sends the markers; the
    ''' program's own read of the stand-in's extra array gives the colour back.
    ''' </summary>
    <Fact>
    Public Sub MarkerButtonMarksTheSelectionOfTheFocusedTable()
        Online()
        Dim writes = Ecu.Sent(&H17).Count
        Dim colors = Ui(Function()
                            Main.MenuFuel.PerformClick()
                            Dim grid As DataGridView = Main.frmFuelGrid.Grid
                            Activate(Main.frmFuelGrid)
                            grid.ClearSelection()
                            grid(3, 2).Selected = True
                            Main.MarkerButton3.PerformClick()
                            Dim shown = grid(3, 2).Style.BackColor
                            welmeLin.frmGlobal.arrayData.fuel.backgroundColor(3, 2) = Color.Empty
                            Assert.True(welmeLin.frmEthernet.ReadExtraArray())
                            Return {shown, welmeLin.frmGlobal.arrayData.fuel.backgroundColor(3, 2)}
                        End Function)
        Assert.Equal({welmeLin.frmGlobal.FuelArrayMarkerColor(2), welmeLin.frmGlobal.FuelArrayMarkerColor(2)}, colors)
        Assert.Equal(writes + 1, Ecu.Sent(&H17).Count)
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Tuning › Anti-Lag Control: enable, dead band, rev limit, arm channel, one cell of each grid
    ''' (the load axis auto-filled first, 0 to 100) and the temperature type and limit are sent and read back as Anti-Lag's own, with no
    ''' message, and Launch Control's stay as they were.
    ''' </summary>
    <Fact>
    Public Sub AntiLagSendsItsOwnSettingsGridsAndTemperature()
        Online()
        Dim writes = Ecu.Sent(&H59).Count
        Dim shownDialogs = App.Dialogs.Count
        Dim launchFields = Function() {CInt(welmeLin.frmGlobal.engineData.lcEnable), welmeLin.frmGlobal.engineData.lcRevLimitRpmDeadBand,
                                       welmeLin.frmGlobal.engineData.lcArmChannel, welmeLin.frmGlobal.engineData.lcTimeArray(3),
                                       welmeLin.frmGlobal.engineData.lcRevLimitRpmArray(3), welmeLin.frmGlobal.engineData.lcIgnitionCompArray(3)}
        Dim launch = Ui(launchFields)
        Ui(Sub()
               Main.menuAntiLagControl.PerformClick()
               Dim form = Forms.frmAntiLagControl
               ' The cut notice lies inside its frame.
               Dim notice = Field(Of TextBox)(form, "infoText")
               Assert.InRange(notice.Right, notice.Left + 1, Field(Of welmeLin.MyFrameBox)(form, "myFrame").Width)
               Field(Of CheckBox)(form, "myEnable").Checked = True
               TypeInto(Field(Of welmeLin.MyTextBox)(form, "alDeadBandText"), "150")
               TypeInto(Field(Of welmeLin.MyTextBox)(form, "alRpmText"), "6500")
               Field(Of welmeLin.MyComboBox())(form, "channelCombo")(0).SelectedIndex = 3
               Dim grids = Field(Of welmeLin.simpleGrid())(form, "myGrid")
               EditCell(grids(0), 3, 0, "12.5")
               EditCell(grids(1), 3, 0, "-5")
               Field(Of Button())(form, "afButton")(0).PerformClick()
               EditCell(grids(2), 3, 0, "40")
               Field(Of welmeLin.MyComboBox)(form, "tempCombo").SelectedIndex = 1
               TypeInto(Field(Of welmeLin.MyTextBox)(form, "tempValue"), "95")
               form.Close()
           End Sub)
        Assert.Equal(writes + 10, Ecu.Sent(&H59).Count)
        Assert.Equal(shownDialogs, App.Dialogs.Count)
        Assert.Equal({"1", "150", "6500", "3", "12.5", "-5.0", "40.0", "1", "95.0"},
                     Ui(Function()
                            With welmeLin.frmGlobal.engineData
                                .alEnable = 0
                                .alRevLimitRpmDeadBand = 0
                                .alRevLimitRpm = 0
                                .alArmChannel = 0
                                .alTempType = 0
                                .alTempLimit = 0
                                .alFuelCompArray(3) = 0
                                .alIgnitionCompArray(3) = 0
                                .alLoadArray(3) = 0
                                Assert.True(welmeLin.frmEthernet.ReadlaunchControl())
                            End With
                            Main.menuAntiLagControl.PerformClick()
                            Dim form = Forms.frmAntiLagControl
                            Dim grids = Field(Of welmeLin.simpleGrid())(form, "myGrid")
                            Dim shown = {CStr(welmeLin.frmGlobal.engineData.alEnable), Field(Of welmeLin.MyTextBox)(form, "alDeadBandText").Text,
                                         Field(Of welmeLin.MyTextBox)(form, "alRpmText").Text,
                                         CStr(Field(Of welmeLin.MyComboBox())(form, "channelCombo")(0).SelectedIndex),
                                         grids(0)(3, 0).Value, grids(1)(3, 0).Value, grids(2)(3, 0).Value,
                                         CStr(Field(Of welmeLin.MyComboBox)(form, "tempCombo").SelectedIndex),
                                         Field(Of welmeLin.MyTextBox)(form, "tempValue").Text}
                            form.Close()
                            Return shown
                        End Function))
        Assert.Equal(launch, Ui(launchFields))
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Help › System Diagnostics: Info lists the local addresses, and Copy puts the text on the
    ''' clipboard.
    ''' </summary>
    <Fact>
    Public Sub SystemDiagnosticsListsLocalAddressesAndCopiesThem()
        App.Start()
        App.Errors.Clear()
        App.Messages.Clear()
        Dim texts = Ui(Function()
                           Main.menuSystemInfo.PerformClick()
                           Dim form = Forms.frmSystem
                           Dim buttons = Find(Of Button)(form)
                           buttons.First(Function(b) b.Text = "Info").PerformClick()
                           buttons.First(Function(b) b.Text = "Copy to Clipboard").PerformClick()
                           Dim shown = form.TextBox1.Text
                           form.Close()
                           Return {shown, Clipboard.GetText()}
                       End Function)
        Assert.Contains("Local IP Address  ", texts(0))
        Assert.Equal(texts(0), texts(1))
        Assert.Contains("Data copied to the clipboard", App.Messages)
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>Data Acquisition › Channel Selection opens the channel dialog with its list.</summary>
    <Fact>
    Public Sub ChannelSelectionMenuOpensTheChannelDialog()
        Online()
        Dim channels As Integer = 0
        App.OnDialog = Answer(Of welmeLin.frmDataAcquisitionChannel)(
            Sub(f)
                channels = Find(Of CheckedListBox)(f)(0).Items.Count
                f.Close()
            End Sub)
        Try
            Ui(Sub() Main.menuDataAcqChannel.PerformClick())
        Finally
            App.OnDialog = Nothing
        End Try
        Assert.True(channels > 0, "no channel dialog")
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Help › Manual - PDF File, Manual - Windows Help File and Wire Diagram: the documents are not
    ''' in the repository, so each says which file it looked for (this machine has no program that
    ''' opens files by type, so the start fails).
    ''' </summary>
    <Fact>
    Public Sub HelpItemsNameTheFileTheyLookFor()
        App.Start()
        App.Messages.Clear()
        Ui(Sub()
               Main.menuHelpManual.PerformClick()
               Main.menuHelpChm.PerformClick()
               Main.menuWireDiagram.PerformClick()
           End Sub)
        Assert.Equal(3, App.Messages.Count)
        Assert.Contains("welmeLinManual.pdf", App.Messages(0))
        Assert.Contains("welmeLinMonitorHelp.chm", App.Messages(1))
        Assert.Contains("welmeLinWireDiagram.pdf", App.Messages(2))
    End Sub

    ''' <summary>Help › peViewer starts the viewer program found on the PATH (stubs/peViewer) with no message.</summary>
    <Fact>
    Public Sub ViewerItemStartsTheViewerOnThePath()
        App.Start()
        App.Messages.Clear()
        Dim path = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../../../stubs")) & IO.Path.PathSeparator & path)
        Try
            Ui(Sub() Main.menuViewer.PerformClick())
        Finally
            Environment.SetEnvironmentVariable("PATH", path)
        End Try
        Assert.Empty(App.Messages)
    End Sub
End Class
