''' <summary>
''' Shows a disclaimer window whose logo, text and margins are chosen by the global monitor mode,
''' and stores the state of its checkbox in a global flag when the window closes. Load fills in the
''' content, sizes the client area from the logo, centres the form over the main form and then lays
''' out the controls through moveForm. Resize calls moveForm again, so the controls follow any
''' change in size. Links in the text are opened through the shell.
''' </summary>
Public Class frmSplash

    ''' <summary>
    ''' Horizontal margin in pixels added on each side of the logo when the client width is computed
    ''' in Load.
    ''' </summary>
    Private offsetWidth As Integer
    ''' <summary>
    ''' Extra client height in pixels added to the base height of 400.
    ''' </summary>
    Private offsetHeight As Integer

    Private Sub frmSplash_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Runs however the form is closed, whether by Button1 or by the window's own close box, so
        ' the global flag always receives the checkbox's final state.
        frmGlobal.displaySplashScreenFlag = CheckBox1.Checked
    End Sub

    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RichTextBox1.Font = New Font("Arial", CSng(frmGlobal.fontSize12), FontStyle.Regular)
        CheckBox1.Font = New Font("Arial", CSng(frmGlobal.fontSize12), FontStyle.Regular)
        Dim disclaimer = ""
        ' Two monitor modes get their own logo and contact text; any other mode value falls to
        ' Case Else.
        Select Case frmGlobal.monitorModeFlag
            Case frmGlobal.MonitorMode.Zentadex_V1
                Me.PictureBox1.Image = My.Resources.Zentadex_Logo
                disclaimer &= "Installation and use of this product and software requires user to be competent in engine tuning and Windows software operations. The user assumes all responsibility for any damage that may occur by using this product." & vbCrLf & vbCrLf
                disclaimer &= "Due to the nature of performance applications, this product carries no express warranty or any implied warranty of merchantability or fitness for a particular purpose." & vbCrLf & vbCrLf
                disclaimer &= "Please refer to www.zentadex.example for further warranty and emission information. Terms and conditions subject to change" & vbCrLf & vbCrLf
                disclaimer &= "For technical assistance with this product, please contact:" & vbCrLf & vbCrLf
                disclaimer &= "Zentadex" & vbCrLf
                disclaimer &= "100 Sample Rd." & vbCrLf
                disclaimer &= "Anytown, OH 00000" & vbCrLf
                disclaimer &= "555.555.0100" & vbCrLf & vbCrLf
                disclaimer &= "www.zentadex.example" & vbCrLf
                disclaimer &= "mailto:support@zentadex.example"
                offsetWidth = 10
                offsetHeight = 0
            Case frmGlobal.MonitorMode.Fenmedor_V1
                Me.PictureBox1.Image = My.Resources.fenmedor_logo
                disclaimer &= "Installation and use of this product and software requires user to be competent in engine tuning and Windows software operations. The user assumes all responsibility for any damage that may occur by using this product." & vbCrLf & vbCrLf
                disclaimer &= "Due to the nature of performance applications, this product carries no express warranty or any implied warranty of merchantability or fitness for a particular purpose." & vbCrLf & vbCrLf
                disclaimer &= "Please refer to www.fenmedor.example for further warranty and emission information. Terms and conditions subject to change" & vbCrLf & vbCrLf
                disclaimer &= "For technical assistance with this product, please contact:" & vbCrLf & vbCrLf
                disclaimer &= "Fenmedor(AB)" & vbCrLf
                disclaimer &= "Exempelgatan(1)" & vbCrLf
                disclaimer &= "000 00 Exempelstad" & vbCrLf
                disclaimer &= "000-00 00 00" & vbCrLf & vbCrLf
                disclaimer &= "www.fenmedor.example" & vbCrLf
                disclaimer &= "mailto:info@fenmedor.example"
                offsetWidth = 10
                ' This mode makes the client area 500 pixels high instead of 400.
                offsetHeight = 100
            Case Else
                Me.PictureBox1.Image = My.Resources.PE_logo_smaller
                disclaimer &= vbCrLf
                disclaimer &= "Installation and use of this product requires a competency in engine "
                disclaimer &= "tuning and fluency with Windows based software. Contoso Engine Management, "
                disclaimer &= "Ltd. is not responsible for any property damage or bodily injury that "
                disclaimer &= "may occur as a result of using this product. The user assumes all "
                disclaimer &= "responsibility for damage that can occur to an engine and or vehicle as "
                disclaimer &= "a result of improper tuning. The system covered in this manual is not "
                disclaimer &= "designed to meet any emission level regulations and does not carry a "
                disclaimer &= "CARB E.O. identification number. Due to the nature of performance "
                disclaimer &= "applications, this product carries no explicit or implied warranty or "
                disclaimer &= "guarantee of fitness for a particular application." & vbCrLf & vbCrLf
                disclaimer &= "Please refer to www.contoso-engine.example for further information. " & vbCrLf & vbCrLf
                disclaimer &= "The products manufactured by Contoso Engine Management, Ltd. are subject "
                disclaimer &= "to change without notification."
                ' The wider margin gives a 300-pixel logo a client width of 500.
                offsetWidth = 100
                offsetHeight = 0
        End Select
        Dim posX As Single
        Dim posY As Single
        ' The loop runs 11 times, from 0 through 10 inclusive, so 11 line breaks are added after
        ' the chosen text.
        For i = 0 To 10
            disclaimer &= vbCrLf
        Next
        Me.RichTextBox1.Text = disclaimer

        ' AutoSize must be set before the next line reads PictureBox1.Width, because it makes the
        ' control's width match the image. For example, a 400-pixel logo with offsetWidth 10 gives
        ' a client size of 420 by 400.
        Me.PictureBox1.SizeMode = PictureBoxSizeMode.AutoSize
        Me.ClientSize = New Point(Me.PictureBox1.Width + offsetWidth * 2, 400 + offsetHeight)

        ' Centres on the main form's client width and height, offset from its outer Left and Top.
        ' For example, Left 100, client width 800 and splash width 420 give 100 + 400 - 210 = 290.
        posX = frmMain.Left + frmMain.ClientRectangle.Width / 2 - Me.Width / 2
        posY = frmMain.Top + frmMain.ClientRectangle.Height / 2 - Me.Height / 2
        Me.Location = New Point(posX, posY)

        ' Called directly so the layout is applied even if setting ClientSize did not change the
        ' size and raised no Resize event.
        moveForm()

        ' The box starts checked, so the flag is saved as True unless the user clears it.
        CheckBox1.Checked = True
    End Sub

    Private Sub RichTextBox1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles RichTextBox1.LinkClicked
        Debug.Print(e.LinkText)
        ' Hands the link text, either a web address or a mailto link, to the shell to open.
        System.Diagnostics.Process.Start(e.LinkText)
    End Sub

    Private Sub frmSplash_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        moveForm()
    End Sub

    Private Sub moveForm()
        ' Centres the logo. For example, a client width of 420 and a logo width of 400 put the
        ' logo at x = 10.
        Dim posX As Single = (ClientSize.Width - PictureBox1.Width) / 2
        PictureBox1.Location = New Point(posX, 10)
        RichTextBox1.Location = New Point(10, PictureBox1.Bottom + 10)
        RichTextBox1.Width = ClientSize.Width - 20
        ' The logo starts at y 10 and the text box 10 pixels below the logo, so subtracting 55
        ' ends the text box 35 pixels above the bottom, leaving a row for the checkbox and button.
        RichTextBox1.Height = ClientSize.Height - PictureBox1.Height - 55
        CheckBox1.Location = New Point(10, ClientSize.Height - CheckBox1.Height - 5)
        ' Centred horizontally and kept 5 pixels above the bottom edge, the same margin as the
        ' checkbox.
        Button1.Location = New Point((ClientSize.Width - Button1.Width) / 2, ClientSize.Height - Button1.Height - 5)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Closing raises FormClosing, which saves the checkbox state.
        Close()
    End Sub
End Class
