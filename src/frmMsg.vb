''' <summary>
''' Shows a custom message box. The caller sets myMessageString and myMessageType before showing the
''' form, and reads myMessageAnswer after it closes. On Load, each button gets its label for that
''' type. The message text is measured, the form is sized to fit both the buttons and the text, and
''' it is centered on frmMain with the shared msgBoxTitle as caption. Each click handler maps its
''' button to an answer according to the type, then closes the form. When the form closes without a
''' button click, myMessageAnswer keeps whatever value it already held.
''' </summary>
Public Class frmMsg
    Public myMessageString As String
    Public myMessageType As myMsgBoxType
    Public myMessageAnswer As myMsgBoxAnswer

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If myMessageType = myMsgBoxType.FindEcu Then
            myMessageAnswer = myMsgBoxAnswer.Networked
        Else
            myMessageAnswer = myMsgBoxAnswer.Yes
        End If
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If myMessageType = myMsgBoxType.FindEcu Then
            myMessageAnswer = myMsgBoxAnswer.Direct
        Else
            myMessageAnswer = myMsgBoxAnswer.No
        End If

        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If myMessageType = myMsgBoxType.YesNoCancel Then
            myMessageAnswer = myMsgBoxAnswer.Cancel
        Else
            myMessageAnswer = myMsgBoxAnswer.No
        End If

        Me.Close()
    End Sub

    Private Sub frmMsg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim myFont As Font
        Dim myGraphic As Graphics
        Dim myTextSize As SizeF
        Dim myFormSize As Point
        Dim myMargin As Integer
        Dim myButtonMargin As Integer
        Dim myFormX As Single
        Dim myFormY As Single
        Dim tempPosition As System.Drawing.Point
        Dim tempRect As Rectangle

        Button1.Text = ""
        Button2.Text = ""
        Button3.Text = ""

        myGraphic = Me.CreateGraphics

        If myMessageType = myMsgBoxType.Critical Then Button1.Text = "OK"
        If myMessageType = myMsgBoxType.Ok Then Button1.Text = "OK"
        If myMessageType = myMsgBoxType.YesNo Then Button1.Text = "Yes" : Button2.Text = "No"
        If myMessageType = myMsgBoxType.FindEcu Then Button1.Text = "Networked" : Button2.Text = "Direct" : Button3.Text = "No"
        If myMessageType = myMsgBoxType.YesNoCancel Then Button1.Text = "Yes" : Button2.Text = "No" : Button3.Text = "Cancel"

        myFont = System.Drawing.SystemFonts.MessageBoxFont

        Label1.Font = myFont
        Label1.Text = myMessageString
        myTextSize = myGraphic.MeasureString(myMessageString, Label1.Font)
        myGraphic.Dispose()

        myButtonMargin = 20
        myMargin = 10

        If myMessageType = myMsgBoxType.FindEcu Or myMessageType = myMsgBoxType.YesNoCancel Then
            myFormSize = New Point(Button1.Width + Button2.Width + Button3.Width + 2 * myButtonMargin + 2 * myMargin, Label1.Height + 50)
        Else
            myFormSize = New Point(Button1.Width + Button2.Width + 2 * myButtonMargin + myMargin, Label1.Height + 50)
        End If

        If myFormSize.X < myTextSize.Width Then
            myButtonMargin += (myTextSize.Width - myFormSize.X + 20) / 2
            myFormSize.X = myTextSize.Width + 20
        End If

        Me.ClientSize = myFormSize

        'make sure main form is visible
        If frmMain.WindowState = FormWindowState.Minimized Then frmMain.WindowState = FormWindowState.Normal

        'position new form top center of main form
        myFormX = frmMain.Left + (frmMain.ClientRectangle.Width / 2) - (Me.Width / 2)
        myFormY = frmMain.Top + (frmMain.ClientRectangle.Height / 2) - (Me.Height / 2)

        Me.Text = msgBoxTitle
        Me.Location = New System.Drawing.Point(myFormX, myFormY)

        'reposition text label
        Label1.Location = New System.Drawing.Point(ClientRectangle.Width / 2 - Me.Label1.Width / 2, 10)
        'position both buttons in middle of screen
        If myMessageType = myMsgBoxType.Critical Then
            System.Media.SystemSounds.Asterisk.Play()
            Button1.Location = New System.Drawing.Point(ClientRectangle.Width / 2 - Me.Button1.Width / 2, ClientRectangle.Height - 35)
            Button2.Visible = False
            Button3.Visible = False
        End If

        If myMessageType = myMsgBoxType.Ok Then
            Button1.Location = New System.Drawing.Point(ClientRectangle.Width / 2 - Me.Button1.Width / 2, ClientRectangle.Height - 35)
            Button2.Visible = False
            Button3.Visible = False
        End If

        If myMessageType = myMsgBoxType.YesNo Then
            Button2.Visible = True
            Button1.Location = New System.Drawing.Point(myButtonMargin, ClientRectangle.Height - 35)
            Button2.Location = New System.Drawing.Point(Button1.Right + myMargin, ClientRectangle.Height - 35)
            Button3.Visible = False
        End If

        If myMessageType = myMsgBoxType.FindEcu Then
            Button1.Location = New System.Drawing.Point(myButtonMargin, ClientRectangle.Height - 35)
            Button2.Location = New System.Drawing.Point(Button1.Right + myMargin, ClientRectangle.Height - 35)
            Button3.Location = New System.Drawing.Point(Button2.Right + myMargin, ClientRectangle.Height - 35)
        End If

        If myMessageType = myMsgBoxType.YesNoCancel Then
            Button1.Location = New System.Drawing.Point(myButtonMargin, ClientRectangle.Height - 35)
            Button2.Location = New System.Drawing.Point(Button1.Right + myMargin, ClientRectangle.Height - 35)
            Button3.Location = New System.Drawing.Point(Button2.Right + myMargin, ClientRectangle.Height - 35)
        End If

        Me.Visible = True
    End Sub
End Class
