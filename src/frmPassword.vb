Option Explicit On

''' <summary>
''' Tuning › Password Protect ECU (help 10115), shown modal. Sets the user password kept in the
''' ECU; the two entries must match before anything is saved. Built like frmPassword1.
''' </summary>
Public Class frmPassword
    Inherits System.Windows.Forms.Form

    Private titleLabel As Label
    Private myLabel(1) As Label
    Private myTextBox(1) As TextBox
    Private myButton As Button

    Public Sub New()

        MyBase.New()
        setupFrame()

    End Sub

    Private Sub setupFrame()

        Me.Size = New Point(300, 200)
        Me.Text = "ECU Password Protection"
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent

        titleLabel = New Label
        Me.Controls.Add(titleLabel)
        titleLabel.Location = New Point(10, 10)
        titleLabel.AutoSize = True
        titleLabel.Font = New System.Drawing.Font("Arial", CSng(fontSize8), System.Drawing.FontStyle.Regular)
        titleLabel.Text = "The ECU can be set up to have a password " & vbCrLf & _
                        " that is required to connect to it." & vbCrLf & vbCrLf
        titleLabel.Text = titleLabel.Text & "Enter a blank password to disable this feature."

        Dim topOfBoxes As Integer = titleLabel.Bottom + 10

        For index As Integer = 0 To 1

            myLabel(index) = New Label
            Me.Controls.Add(myLabel(index))
            myLabel(index).AutoSize = True
            myLabel(index).Location = New Point(10, topOfBoxes + index * 30 + LabelToTextBoxOffset)

            myTextBox(index) = New TextBox
            Me.Controls.Add(myTextBox(index))
            myTextBox(index).Location = New Point(100, topOfBoxes + index * 30)
            myTextBox(index).UseSystemPasswordChar = True

        Next index

        myButton = New Button
        Me.Controls.Add(myButton)
        AddHandler myButton.Click, AddressOf myButtonClick
        myButton.Width = 75
        myButton.Location = New Point(CInt(Me.Width / 2 - myButton.Width / 2), myLabel(1).Bottom + 10)

        myLabel(0).Text = "Password"
        myLabel(1).Text = "Confirm"
        myButton.Text = "OK"

    End Sub

    Private Sub myButtonClick(ByVal sender As Object, _
                           ByVal e As System.EventArgs)

        Dim pwd As String = myTextBox(0).Text
        Dim pwdc As String = myTextBox(1).Text

        ' On a mismatch nothing is saved and the dialog stays open.
        If pwd = pwdc Then
            ' Cut to 8 characters and space-padded, as frmGetPassword does with the entry it
            ' compares; eight spaces (16 bytes UTF-16) mean no password (CheckForPassword).
            If pwd.Length > 8 Then
                pwd = Mid(pwd, 1, 8)
            End If

            pwd = pwd & Space(8 - pwd.Length)

            ' WriteExtraArray runs encodeExtraArray, which stores passwordArray in extraArray
            ' 635-650, and sends those 16 bytes when online.
            arrayData.passwordArray = System.Text.Encoding.Unicode.GetBytes(pwd)
            frmEthernet.WriteExtraArray(635, 650)

            Me.Close()
        Else
            frmMain.myMsgBox("Passwords not the same!", MyMsgBoxType.ok)
        End If
    End Sub

End Class
