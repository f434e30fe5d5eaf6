Option Explicit On

''' <summary>
''' Help › Update Firmware (help 10088), shown modal. It chooses the ECU firmware file, kept in
''' firmwareUpdateFileName and saved with the configuration. This program holds no command that
''' writes the ECU's own firmware, so nothing is sent.
''' </summary>
Public Class frmLoad
    Inherits System.Windows.Forms.Form

    Private browseButton As Button
    Private fileNameText As TextBox
    Private infoLabel As Label

    Public Sub New()

        MyBase.New()
        setupFrame()

    End Sub

    Private Sub setupFrame()

        Me.ClientSize = New Size(440, 90)
        Me.Text = "Update Firmware"
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent

        browseButton = New Button
        Me.Controls.Add(browseButton)
        AddHandler browseButton.Click, AddressOf browseButtonClick
        browseButton.Text = "Browse"
        browseButton.Location = New Point(10, 10)

        fileNameText = New TextBox
        Me.Controls.Add(fileNameText)
        fileNameText.ReadOnly = True
        fileNameText.Location = New Point(browseButton.Right + 10, browseButton.Top + LabelToTextBoxOffset)
        fileNameText.Width = Me.ClientSize.Width - fileNameText.Left - 10
        fileNameText.Text = firmwareUpdateFileName

        infoLabel = New Label
        Me.Controls.Add(infoLabel)
        infoLabel.AutoSize = True
        infoLabel.Location = New Point(10, browseButton.Bottom + 15)
        infoLabel.Text = "ECU firmware file. This program cannot write the ECU firmware itself."

    End Sub

    ''' <summary>
    ''' The stored file name is kept when the dialog is cancelled, as in frmLoadOther.
    ''' </summary>
    Private Sub browseButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Using myOpenFileDialog As New OpenFileDialog
            myOpenFileDialog.FileName = firmwareUpdateFileName
            myOpenFileDialog.Filter = "peb (*.peb)|*.peb| All Files (*.*)|*.*"
            If myOpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                firmwareUpdateFileName = myOpenFileDialog.FileName
            End If
        End Using
        fileNameText.Text = firmwareUpdateFileName
    End Sub

End Class
