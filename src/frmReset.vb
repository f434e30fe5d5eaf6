Option Explicit On

''' <summary>
''' Help › ECU Diagnostics/Reset (help 10089), shown modal. One button resets the ECU's EEPROM and
''' one erases its FRAM; the outcome of the last command is shown under the buttons.
''' </summary>
Public Class frmReset
    Inherits System.Windows.Forms.Form

    Private titleLabel As Label
    Private resultLabel As Label
    Private eepromButton As Button
    Private framButton As Button

    Public Sub New()

        MyBase.New()
        setupFrame()

    End Sub

    Private Sub setupFrame()

        Me.ClientSize = New Size(300, 120)
        Me.Text = "ECU Diagnostics/Reset"
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent

        titleLabel = New Label
        Me.Controls.Add(titleLabel)
        titleLabel.Location = New Point(10, 10)
        titleLabel.AutoSize = True
        titleLabel.Font = New System.Drawing.Font("Arial", CSng(fontSize8), System.Drawing.FontStyle.Regular)
        titleLabel.Text = "Reset the ECU's EEPROM or erase its FRAM."

        eepromButton = New Button
        Me.Controls.Add(eepromButton)
        AddHandler eepromButton.Click, AddressOf eepromButtonClick
        eepromButton.Text = "Reset EEPROM"
        eepromButton.Width = 120
        eepromButton.Location = New Point(20, titleLabel.Bottom + 15)

        framButton = New Button
        Me.Controls.Add(framButton)
        AddHandler framButton.Click, AddressOf framButtonClick
        framButton.Text = "Erase FRAM"
        framButton.Width = 120
        framButton.Location = New Point(eepromButton.Right + 20, eepromButton.Top)

        resultLabel = New Label
        Me.Controls.Add(resultLabel)
        resultLabel.AutoSize = True
        resultLabel.Location = New Point(10, eepromButton.Bottom + 15)

    End Sub

    ' sendResetEeprom and sendEraseFram ask to search for the ECU themselves when none has been
    ' found yet (myIpPort = 0), and return False when no answer or no OK comes back.
    Private Sub eepromButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        showResult("EEPROM Reset", frmEthernet.sendResetEeprom())
    End Sub

    Private Sub framButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        showResult("FRAM Erase", frmEthernet.sendEraseFram())
    End Sub

    Private Sub showResult(ByVal commandName As String, ByVal result As Boolean)
        If result = True Then
            resultLabel.Text = commandName & ": Done"
        Else
            resultLabel.Text = commandName & ": Failed!"
        End If
    End Sub

End Class
