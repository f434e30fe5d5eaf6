''' <summary>
''' Ways of answering the program's own modal forms through App.OnDialog.
''' </summary>
Public Module DialogAnswers
    ''' <summary>
    ''' Answers each dialog of type T once with work. The harness calls OnDialog again while work
    ''' runs (nested message boxes, Delay), and then finds the dialog already handled.
    ''' </summary>
    Public Function Answer(Of T As Form)(ByVal work As Action(Of T)) As Func(Of Form, Boolean)
        Dim seen As New HashSet(Of Form)
        Return Function(f)
                   If Not TypeOf f Is T Then Return False
                   If seen.Add(f) Then work(DirectCast(f, T))
                   Return True
               End Function
    End Function
End Module

Public Class MaintenanceTests
    ''' <summary>Help › ECU Diagnostics/Reset: both buttons reach the ECU and report its OK.</summary>
    <Fact>
    Public Sub ResetFormResetsEepromAndErasesFram()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Dim results As New List(Of String)
        App.OnDialog = Answer(Of welmeLin.frmReset)(
            Sub(f)
                For Each b In f.Controls.OfType(Of Button)()
                    b.PerformClick()
                    results.Add(f.Controls.OfType(Of Label)().Last().Text)
                Next
                f.Close()
            End Sub)
        Try
            Ui(Sub() Main.ResetEepromMenu.PerformClick())
        Finally
            App.OnDialog = Nothing
        End Try
        Assert.NotEmpty(Ecu.Sent(&H2A))
        Assert.Contains(Ecu.Sent(&H30), Function(r) r(6) = 9)
        Assert.Equal({"EEPROM Reset: Done", "FRAM Erase: Done"}, results)
    End Sub

    ''' <summary>
    ''' Tuning › Password Protect ECU stores the password in the ECU; the next connect asks for it,
    ''' and a wrong answer leaves reduced access.
    ''' </summary>
    <Fact>
    Public Sub PasswordSetInTheEcuIsAskedForAtTheNextConnect()
        Ecu.Start()
        Assert.True(Ecu.Connect())
        App.OnDialog = Answer(Of welmeLin.frmPassword)(
            Sub(f)
                For Each box In f.Controls.OfType(Of TextBox)()
                    box.Text = "secret"
                Next
                f.Controls.OfType(Of Button)().First().PerformClick()
            End Sub)
        Try
            Ui(Sub() Main.MenuPassword.PerformClick())
            ConnectWithPassword("wrong")
            Assert.False(Ui(Function() welmeLin.frmGlobal.passwordValidFlag))
            Assert.Contains(App.Messages, Function(m) m.StartsWith("Incorrect Password!"))
            ConnectWithPassword("secret")
            Assert.True(Ui(Function() welmeLin.frmGlobal.passwordValidFlag))
            Assert.DoesNotContain(App.Messages, Function(m) m.StartsWith("Incorrect Password!"))
        Finally
            App.OnDialog = Nothing
        End Try
    End Sub

    ''' <summary>Connects again, answering the password prompt, which must appear.</summary>
    Private Sub ConnectWithPassword(ByVal guess As String)
        Dim asked As Boolean = False
        App.OnDialog = Answer(Of welmeLin.frmGetPassword)(
            Sub(f)
                asked = True
                f.TextBox1.Focus()
                f.TextBox1.Text = guess
                f.Button1.Focus()
                f.Button1.PerformClick()
            End Sub)
        App.Messages.Clear()
        Assert.True(Ecu.Connect())
        Assert.True(asked, "no password prompt")
    End Sub

    ''' <summary>
    ''' Help › Update ETC Firmware: the loader switches the ETC to its boot loader, erases and sets up
    ''' the flash, and sends each of the file's records whole, in its own length. A record for a
    ''' memory location it does not know stops the transfer, which then fails.
    ''' </summary>
    <Fact>
    Public Sub EtcFirmwareUpdateSendsTheFileToTheEtc()
        ' "PE " and "ETC" headers; from byte 100 one record (address &H9000, 8 words, location
        ' &HFD, sent as &H7F with address - &H4000), then the all-zero end record, last in the file.
        Dim bytes(127) As Byte
        Text.Encoding.ASCII.GetBytes("PE ").CopyTo(bytes, 0)
        Text.Encoding.ASCII.GetBytes("ETC").CopyTo(bytes, 12)
        Array.Copy(New Byte() {0, &H90, 8, 0, &HFD, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16}, 0, bytes, 100, 22)
        Ecu.Start()
        Assert.True(Ecu.Connect())
        Dim info As String = UpdateEtc(bytes)
        Assert.Contains("ETC Found: BootloadMode", info)
        Assert.Contains("Success!!", info)
        ' Length 22, the record, then the packet's spare zero byte.
        Assert.Equal(New Byte() {0, 22, 0, &H50, 8, 0, &H7F, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 0}, Ecu.Sent(&HCA)(0).Skip(4))
        bytes(104) = &H10
        Assert.Contains("Fail!", UpdateEtc(bytes))
        Assert.Contains("unknown memory location: 16", App.Messages)
    End Sub

    ''' <summary>Runs Help › Update ETC Firmware's Update on a file of these bytes; returns what it shows.</summary>
    Private Function UpdateEtc(ByVal bytes As Byte()) As String
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "welmeLin-etc.peb")
        IO.File.WriteAllBytes(file, bytes)
        Dim info As String = Nothing
        App.OnDialog = Answer(Of welmeLin.frmLoadOther)(
            Sub(f)
                f.updateButton.PerformClick()
                info = f.infoText.Text
                f.Close()
            End Sub)
        Try
            Ui(Sub()
                   welmeLin.frmGlobal.etcFirmwareUpdateFileName = file
                   Main.menuUpdateEtcFirmware.PerformClick()
               End Sub)
        Finally
            App.OnDialog = Nothing
        End Try
        Return info
    End Function
End Class
