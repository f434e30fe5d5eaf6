' Takes a Basic Mode password typed twice in masked boxes. When both entries match, it stores the
' password in engineData as a space-padded eight-character UTF-16 byte array, asks frmEthernet to
' write the setup block, and closes the form; basicModeFlag is cleared on activation.
Option Explicit On

Imports System.Math
Imports System.Text


Public Class frmPassword1

    Private setupFlag As Boolean
    Private titleLabel As Label
    Private myLabel(1) As Label
    Private myTextBox(1) As TextBox
    Private myButton As Button

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        setupFlag = True
        setupFrame()

    End Sub

    Private Sub setupFrame()

        Me.Size = New Point(300, 200)
        Me.Text = "Basic Mode Password Configuration"

        titleLabel = New Label
        Me.Controls.Add(titleLabel)
        titleLabel.Location = New Point(10, 10)
        titleLabel.AutoSize = True
        titleLabel.Font = New System.Drawing.Font("Arial", CSng(fontSize8), System.Drawing.FontStyle.Regular)
        titleLabel.Text = "Basic Mode can be setup to have a password " & vbCrLf & _
                        " that is required to exit Basic Mode." & vbCrLf & vbCrLf
        titleLabel.Text = titleLabel.Text & "Enter a blank password to disable this feature."

        Dim topOfBoxes As Integer = titleLabel.Bottom + 10

        For index As Integer = 0 To 1

            myLabel(index) = New Label
            Me.Controls.Add(myLabel(index))
            myLabel(index).AutoSize = True
            ' Labels sit on the same 30-pixel rows as their text boxes, shifted down by
            ' LabelToTextBoxOffset so they line up with the box text.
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

        Dim top As Integer = myLabel(1).Bottom + 10
        ' Centers the button on the form width: with the 300-pixel width, 150 - 37.5 = 112.5,
        ' which CInt rounds to 112.
        Dim left As Integer = CInt(Me.Width / 2 - myButton.Width / 2)
        myButton.Location = New Point(left, top)

        myLabel(0).Text = "Password"
        myLabel(1).Text = "Confirm"
        myButton.Text = "OK"

    End Sub


    Private Sub myButtonClick(ByVal sender As Object, _
                           ByVal e As System.EventArgs)

        Dim pwd As String = myTextBox(0).Text
        Dim pwdc As String = myTextBox(1).Text

        If pwd = pwdc Then
            ' Entries longer than eight characters are cut to their first eight, then shorter ones
            ' are padded with spaces, so "abc" becomes "abc" plus five spaces, or 16 bytes in
            ' UTF-16, and a blank entry becomes eight spaces.
            If pwd.Length > 8 Then
                pwd = Mid(pwd, 1, 8)
            End If

            pwd = pwd & Space(8 - pwd.Length)

            engineData.basicModePassword = System.Text.Encoding.Unicode.GetBytes(pwd)
            ' The setup block is written after engineData is updated, so it carries the new value.
            frmEthernet.WriteSetupBlock()

            basicModeFlag = True
            Me.Close()
        Else
            frmMain.myMsgBox("Passwords not the same!", MyMsgBoxType.ok)
        End If
    End Sub

    Private Sub frmPassword1_Activated(ByVal sender As Object, _
                          ByVal e As System.EventArgs) _
                          Handles Me.Activated

        ' Cleared on every activation, so the flag becomes True only through a matching OK.
        basicModeFlag = False
    End Sub


End Class
