Option Explicit On

''' <summary>
''' Modal dialog opened by an injector's "Turn on continuously" box in frmOutputDiagnostics. The
''' injector (1-based) is switched on with testInjectors when the dialog is shown and off again
''' when it closes; meanwhile the ECU's test injector status is shown.
''' </summary>
Public Class frmOutputDiagnostics1
    Inherits System.Windows.Forms.Form

    Private injectorNumber As Byte
    Private infoLabel As Label
    Private statusLabel As Label
    Private WithEvents offButton As Button
    Private WithEvents statusTimer As System.Windows.Forms.Timer

    Public Sub New(ByVal injector As Integer)

        MyBase.New()
        injectorNumber = injector

        Me.ClientSize = New Size(260, 110)
        Me.Text = "Injector " & injector
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent

        infoLabel = New Label
        Me.Controls.Add(infoLabel)
        infoLabel.AutoSize = True
        infoLabel.Location = New Point(10, 10)
        infoLabel.Text = "Injector " & injector & " is on until this window is closed."

        statusLabel = New Label
        Me.Controls.Add(statusLabel)
        statusLabel.AutoSize = True
        statusLabel.Location = New Point(10, infoLabel.Bottom + 10)

        offButton = New Button
        Me.Controls.Add(offButton)
        offButton.Text = "Turn Off"
        offButton.Width = 100
        offButton.Location = New Point((Me.ClientSize.Width - offButton.Width) \ 2, statusLabel.Bottom + 15)
        Me.CancelButton = offButton

        statusTimer = New System.Windows.Forms.Timer
        statusTimer.Interval = 250

    End Sub

    Private Sub frmShown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' The on time is the longest the time conversion allows (600 s); closing turns it off sooner.
        If frmEthernet.testInjectors(injectorNumber, TimeToEcuUnits(600), True) = False Then
            infoLabel.Text = "Injector " & injectorNumber & ": no reply from the ECU!"
        End If
        statusTimer.Enabled = True

    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        statusTimer.Enabled = False
        frmEthernet.testInjectors(injectorNumber, 0, False)

    End Sub

    Private Sub offButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles offButton.Click
        Me.Close()
    End Sub

    Private Sub statusTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles statusTimer.Tick
        statusLabel.Text = "Test Status: " & realTimeData.testInjectorStatus
    End Sub

End Class
