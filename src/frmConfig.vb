Option Explicit On

''' <summary>
''' Configuration error window. checkForConfigErrors shows it, with updateMessage, while
''' configErrorString holds any error and hides it again when the string is empty.
''' </summary>
Public Class frmConfig
    Inherits System.Windows.Forms.Form

    Private messageLabel As Label

    Public Sub New()

        MyBase.New()
        Me.Text = "Configuration Error"
        Me.ClientSize = New Size(400, 120)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen

        messageLabel = New Label
        Me.Controls.Add(messageLabel)
        With messageLabel
            .Location = New Point(10, 10)
            .Size = New Size(Me.ClientSize.Width - 20, Me.ClientSize.Height - 20)
            .Font = New Font("Arial", fontSize10, FontStyle.Bold)
            .ForeColor = Color.Red
            .TextAlign = ContentAlignment.MiddleCenter
        End With

    End Sub

    ''' <summary>
    ''' Shows the current configErrorString.
    ''' </summary>
    Public Sub updateMessage()
        messageLabel.Text = configErrorString
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' While overrideDisposeFlag is set, the form is hidden rather than disposed, so the next
        ' checkForConfigErrors can show it again.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

End Class
