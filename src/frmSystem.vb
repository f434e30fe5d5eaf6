''' <summary>
''' A diagnostics window creates seven buttons in code, stacks them in a column beside TextBox1, and
''' sends every click through one handler keyed on each button's Tag. Each action appends text to
''' TextBox1: system and address details, or the captured standard output of ping, ipconfig /all or
''' netsh, each run without a window. The collected text can then be cleared, written to a file
''' chosen in a save dialog, or copied to the clipboard. setupFlag keeps the layout routine idle
''' until the constructor has created every button, since layout can be requested while controls are
''' still being built.
''' </summary>
Public Class frmSystem

    ''' <summary>
    ''' The BUTTON_ constants serve both as indexes into myButton and as the Tag values read back in
    ''' myButton_Click, so each must be unique and within 0 to 6.
    ''' </summary>
    Private Const BUTTON_INFO As Integer = 0
    Private Const BUTTON_PING As Integer = 1
    Private Const BUTTON_IPCONFIG As Integer = 2
    Private Const BUTTON_FIREWALL As Integer = 3
    Private Const BUTTON_CLEAR As Integer = 4
    Private Const BUTTON_SAVE As Integer = 5
    Private Const BUTTON_COPY As Integer = 6
    ''' <summary>
    ''' Upper bound 6 gives seven slots, one per constant; the constructor and moveForm loop to
    ''' UBound, so a new button needs a larger array and a new constant.
    ''' </summary>
    Private myButton(6) As Button 'Button Array on Form
    Private setupFlag As Boolean = True 'Form is Setting up

  
    Public Sub New()
        InitializeComponent() 'Inital Forms

        'Get controls on form dim as cmdButtons
        For i As Integer = 0 To UBound(myButton)
            'Position Buttons
            myButton(i) = New Button
            Me.Controls.Add(myButton(i))
            With myButton(i)
                .Font = New Font("Courier New", fontSize8, FontStyle.Bold)
                .Width = 130
                ' Tag holds the array index so the single shared click handler can tell the
                ' buttons apart; CInt turns it back into an Integer there.
                .Tag = i
                'assign a click handler to each button
                AddHandler .Click, New EventHandler(AddressOf myButton_Click)


            End With
        Next
        ' Only from here on may moveForm position controls; before this, entries of myButton can
        ' still be Nothing.
        setupFlag = False
    End Sub

    Private Sub frmSystem_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Setting ClientSize may raise Resize, which calls moveForm; the explicit call below runs
        ' after the texts are set either way.
        Me.ClientSize = New Point(800, 600)
        Me.Text = "System Diagnostics"
        Me.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        myButton(BUTTON_INFO).Text = "Info"
        myButton(BUTTON_PING).Text = "Ping"
        myButton(BUTTON_IPCONFIG).Text = "Ipconfig"
        myButton(BUTTON_FIREWALL).Text = "Firewall"
        myButton(BUTTON_SAVE).Text = "Save to File"
        myButton(BUTTON_CLEAR).Text = "Clear Window"
        myButton(BUTTON_COPY).Text = "Copy to Clipboard"

        ' A hidden button still takes its place in the column, because moveForm places all seven
        ' regardless of visibility, leaving a gap before Clear Window.
        myButton(BUTTON_FIREWALL).Visible = False 'Vista Problem
        moveForm()
    End Sub

    Private Sub frmSystem_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        moveForm()

    End Sub

#Region " Button Click "
    Private Sub myButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' check which button got clicked based on its Tag
        Select Case CInt(DirectCast(sender, Button).Tag)
            Case BUTTON_INFO
                info()
            Case BUTTON_PING
                ping()
            Case BUTTON_IPCONFIG
                ipconfig()
            Case BUTTON_FIREWALL
                fireWall()
            Case BUTTON_CLEAR
                TextBox1.Text = ""
            Case BUTTON_SAVE
                save()
            Case BUTTON_COPY ' Copy
                myClipBoard()
        End Select
    End Sub
#End Region

    Private Sub moveForm()
        '***************************************************************************************************
        'Move Form Labels and Combo's
        '
        '
        '***************************************************************************************************
        If setupFlag Then Exit Sub
        ' Each button sits 10 pixels below the previous one's Bottom, so array order is display
        ' order; a 23-pixel-tall first button puts the second at y = 20 + 23 + 10 = 53.
        myButton(BUTTON_INFO).Location = New Point(10, 20)
        For i As Integer = 1 To UBound(myButton)
            myButton(i).Location = New Point(10, myButton(i - 1).Bottom + 10)
        Next
        TextBox1.Location = New Point(myButton(BUTTON_INFO).Right + 10, myButton(BUTTON_INFO).Top)
        ' With the 800x600 client area and 130-wide buttons, the box starts at x = 10 + 130 + 10 =
        ' 150, y = 20, and is 800 - 130 - 20 = 650 wide and 600 - 20 = 580 high.
        TextBox1.Size = New Point(Me.ClientSize.Width - myButton(BUTTON_INFO).Width - 20, Me.ClientSize.Height - 20)

    End Sub

    Private Sub info()
        disp("System Infomation")
        disp("OS Name           " & My.Computer.Info.OSFullName.ToString)
        disp("OS Version        " & My.Computer.Info.OSVersion.ToString)
        disp("dotNet Version    " & System.Environment.Version.ToString)
        disp("Primary Screen    " & Screen.PrimaryScreen.Bounds.Size.ToString)
        disp("Locale            " & System.Globalization.CultureInfo.CurrentCulture.EnglishName.ToString)
        disp("                   ")
        disp("ECU Mac Address   " & myMacAddress)
        disp("ECU IP Address    " & myIpAddress)
        ' The lookup uses the machine's own host name; the result is stored in the shared myIPHost
        ' field, and each address it lists gets its own line.
        myIPHost = Net.Dns.GetHostEntry(Net.Dns.GetHostName())
        For i As Integer = 0 To myIPHost.AddressList.Length - 1
            disp("Local IP Address  " & myIPHost.AddressList(i).ToString)
        Next
        disp("")
        disp("")
    End Sub

    ''' <summary>
    ''' Every labelled line goes through here, appending at the end of the box with a CRLF line
    ''' break.
    ''' </summary>
    Private Sub disp(ByVal x As String)
        TextBox1.AppendText(x & vbCrLf)
    End Sub

    Private Sub save()
        'save text to fiile
        Dim sw As IO.StreamWriter
        Dim fileName As String
        Dim myFileDialog As New SaveFileDialog
        myFileDialog.InitialDirectory = startUpDirectory
        myFileDialog.Filter = "txt Files (*.txt)|*.txt|All Files (*.*)|*.*"
        myFileDialog.AddExtension = True
        ' If the dialog returns anything but OK, nothing is written.
        If myFileDialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
            'return to main form
        Else
            'Write Data to File
            fileName = myFileDialog.FileName
            ' Passing False for append overwrites an existing file instead of extending it.
            sw = New IO.StreamWriter(fileName, False)
            sw.WriteLine(TextBox1.Text)
            sw.Close()
            frmMain.myMsgBox("Done", myMsgBoxType.Ok)
        End If
    End Sub

    Private Sub ping()
        Dim ftpAddress As String = myIpAddress
        Dim ftpProc As New Process()

        If ftpAddress = "0.0.0.0" Then
            ftpAddress = EcuAddressOr("169.254.112.101")
        End If
        disp("Ping: " & ftpAddress & " - Please Wait")

        Dim results As String
        ftpProc.StartInfo.UseShellExecute = False
        ftpProc.StartInfo.RedirectStandardOutput = True
        Try
            ftpProc.StartInfo.FileName = "ping"
            ' The address is the only argument, so ping runs with its default settings.
            ftpProc.StartInfo.Arguments = ftpAddress
            ftpProc.StartInfo.CreateNoWindow = True
            ftpProc.Start()
            ' ReadToEnd blocks until the child closes its output, holding the form until ping
            ' finishes; reading before WaitForExit keeps a full output buffer from stalling the
            ' child.
            results = ftpProc.StandardOutput.ReadToEnd()
            ' Tool output is appended with &= rather than disp, so no extra line break is added
            ' beyond what the tool prints.
            TextBox1.Text &= results
            ftpProc.WaitForExit()
        Catch ex As ApplicationException
            TextBox1.Text &= ex.Message & " Error Detected"
        Finally
            ' Disposing in Finally releases the Process object whether or not the run succeeded.
            ftpProc.Dispose()
        End Try
        disp("")
        disp("")
    End Sub

    Private Sub ipconfig()
        disp("Ipconfig:")
        ' Display the network configuration
        Dim results As String
        Dim ftpProc As New Process()
        ftpProc.StartInfo.UseShellExecute = False
        ftpProc.StartInfo.RedirectStandardOutput = True
        Try
            ftpProc.StartInfo.FileName = "ipconfig"
            ' The /all switch asks ipconfig for full detail on every adapter.
            ftpProc.StartInfo.Arguments = "/all"
            ftpProc.StartInfo.CreateNoWindow = True
            ftpProc.Start()
            results = ftpProc.StandardOutput.ReadToEnd()
            TextBox1.Text &= results
            ftpProc.WaitForExit()
        Catch ex As ApplicationException
            TextBox1.Text &= ex.Message & " Error Detected"
        Finally
            ftpProc.Dispose()
        End Try
        disp("")
        disp("")
    End Sub

    Private Sub fireWall()
        disp("Firewall:")
        ' Display the firewall information
        Dim results As String
        Dim ftpProc As New Process()
        ftpProc.StartInfo.UseShellExecute = False
        ftpProc.StartInfo.RedirectStandardOutput = True
        Try
            ftpProc.StartInfo.FileName = "netsh"
            ' Only the firewall rule with exactly this name is shown.
            ftpProc.StartInfo.Arguments = "advfirewall firewall show rule name=pe3Monitor"
            ftpProc.StartInfo.CreateNoWindow = True
            ftpProc.Start()
            results = ftpProc.StandardOutput.ReadToEnd()
            TextBox1.Text &= results
            ftpProc.WaitForExit()
        Catch ex As ApplicationException
            TextBox1.Text &= ex.Message & " Error Detected"
        Finally
            ftpProc.Dispose()
        End Try
        disp("")
        disp("")
    End Sub

    Private Sub myClipBoard()
        ' Clearing first and then setting text leaves the clipboard holding only the full window
        ' text.
        Clipboard.Clear()
        Clipboard.SetText(TextBox1.Text)
        frmMain.myMsgBox("Data copied to the clipboard", myMsgBoxType.Ok)
    End Sub

End Class
