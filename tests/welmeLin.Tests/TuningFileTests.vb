''' <summary>
''' Tuning files on the PC: File › Save Tuning File to PC and File › Tuning File Compare. Mono's
''' file dialogs hang now and then under Xvfb, so the tests start where the handlers go once their
''' dialog has given the file.
''' </summary>
Public Class TuningFileTests
    Implements IDisposable

    Private ReadOnly files As String() = Enumerable.Range(0, 3).Select(Function(i) IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".ped")).ToArray()

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each file In files
            IO.File.Delete(file)
        Next
        If App.MainForm IsNot Nothing Then Ui(Sub() welmeLin.My.MyProject.Forms.frmCompare.Close())
    End Sub

    ''' <summary>
    ''' A file saved over a longer one holds the new record alone, as a file saved anew. One saved
    ''' while the secondary tables are in use holds as many tables.
    ''' </summary>
    <Fact>
    Public Sub SavingOverALongerFileLeavesOnlyTheNewData()
        App.Start()
        IO.File.WriteAllBytes(files(0), Enumerable.Repeat(CByte(&HFF), 20000).ToArray())
        Ui(Sub()
               Main.SaveDataToFile(files(0))
               Main.SaveDataToFile(files(1))
               welmeLin.frmGlobal.usingSecondaryTablesFlag = True
               Main.SaveDataToFile(files(2))
               welmeLin.frmGlobal.usingSecondaryTablesFlag = False
           End Sub)
        Assert.Equal(IO.File.ReadAllBytes(files(1)), IO.File.ReadAllBytes(files(0)))
        Assert.Equal(New IO.FileInfo(files(1)).Length, New IO.FileInfo(files(2)).Length)
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>
    ''' Two files saved on different days, one fuel cell apart: the compare's grid marks the primary
    ''' fuel table alone; the dates lie in the text trailer, which it skips. A file compared with
    ''' itself then marks nothing.
    ''' </summary>
    <Fact>
    Public Sub CompareMarksTheSectionsThatDiffer()
        App.Start()
        Ui(Sub()
               Main.SaveDataToFile(files(0))
               welmeLin.frmGlobal.arrayData.fuel.raw(3, 4) += 1US
               Main.SaveDataToFile(files(1))
               welmeLin.frmGlobal.arrayData.fuel.raw(3, 4) -= 1US
           End Sub)
        Dim saved = IO.File.ReadAllBytes(files(1))
        ' Another day: the last digit of the day in "Date: MM-dd-yyyy".
        Dim day = Text.Encoding.ASCII.GetString(saved).LastIndexOf("Date: ") + 10
        saved(day) = saved(day) Xor CByte(1)
        IO.File.WriteAllBytes(files(1), saved)
        Dim compare = Ui(Function() welmeLin.My.MyProject.Forms.frmCompare)
        Dim compareWith As Action(Of String) = Sub(file) Ui(Sub()
                                                                GetType(welmeLin.frmCompare).GetField("file2Name", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(compare, file)
                                                                compare.Button1.PerformClick()
                                                            End Sub)
        Dim marked As Func(Of Object()) = Function() Ui(Function() compare.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)()).Where(Function(c) c.Style.BackColor = Color.Yellow).Select(Function(c) c.Value).ToArray())
        Ui(Sub()
               Main.menuFileCompare.PerformClick()
               GetType(welmeLin.frmCompare).GetField("file1Name", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(compare, files(0))
           End Sub)
        compareWith(files(1))
        Assert.Equal(New Object() {"Fuel Table - Primary"}, marked())
        Assert.Equal("Files are different! ", Ui(Function() compare.Label1.Text))
        ' A file compared with itself next leaves no section marked.
        compareWith(files(0))
        Assert.Equal("Files are the same!", Ui(Function() compare.Label1.Text))
        Assert.Empty(marked())
        Assert.Empty(App.Errors)
    End Sub

    ''' <summary>File › Open Tuning File from PC reads a saved file; one cut short after its header is refused.</summary>
    <Fact>
    Public Sub OpenReadsASavedFileAndRefusesOneCutShort()
        App.Start()
        Ui(Sub() Main.SaveDataToFile(files(0)))
        IO.File.WriteAllBytes(files(1), IO.File.ReadAllBytes(files(0)).Take(51).ToArray())
        Assert.True(Ui(Function() Main.ReadDataFromFile(files(0), 0)))
        Assert.False(Ui(Function() Main.ReadDataFromFile(files(1), 0)))
        Assert.Empty(App.Errors)
    End Sub
End Class
