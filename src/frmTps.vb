''' <summary>
''' Shows the TPS reading and lets the user capture the closed and open sensor voltages as the
''' calibration endpoints. The constructor fills the label, then centers each control using sizes
''' set just before, stacking each one under the previous. Each capture button turns the raw reading
''' into volts, converts it to ECU units, stores it in engineData and writes the setup block. Done
''' disposes the form.
''' </summary>
Public Class frmTps

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' The label text is filled in before positioning because the centering below uses Label1's
        ' current width.
        updateValues()
        Me.ClientSize = New Point(400, 200)
        Label1.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        Label2.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        Label2.Text = "Position the TPS in each position and press the button."
        Button1.Text = "TPS closed"
        Button2.Text = "TPS open"
        Button3.Text = "Done"
        Button1.Width = 100
        Button2.Width = 100
        Button3.Width = 100
        Label1.Location = New Point((Me.ClientSize.Width - Label1.Width) / 2, 20)
        Label2.Location = New Point((Me.ClientSize.Width - Label2.Width) / 2, Label1.Bottom + 15)
        Button1.Location = New Point((Me.ClientSize.Width - Button1.Width) / 2, Label2.Bottom + 15)
        ' Button2 and Button3 are centered with Button1.Width, which is correct only because all
        ' three widths were set to 100 above.
        Button2.Location = New Point((Me.ClientSize.Width - Button1.Width) / 2, Button1.Bottom + 15)
        Button3.Location = New Point((Me.ClientSize.Width - Button1.Width) / 2, Button2.Bottom + 15)
    End Sub
    Sub updateValues()
        Label1.Text = "TPS " & realTimeData.tps.cal.ToString(realTimeData.tps.format) & " %"
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Dispose()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim voltage As Single
        ' VB's "/" is floating division, so raw is scaled as a count out of 1024 across 5 V: raw
        ' 512 gives 512 / 1024 * 5 = 2.5 V.
        voltage = (realTimeData.tps.raw / 1024) * 5
        engineData.tpsSensorMinVolts = VoltsToEcuUnits(voltage, 5)
        ' Each button writes the setup block right after setting its own field, so closed and open
        ' can be captured in either order.
        WriteSetupBlock()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim voltage As Single
        voltage = (realTimeData.tps.raw / 1024) * 5
        engineData.tpsSensorMaxVolts = VoltsToEcuUnits(voltage, 5)
        WriteSetupBlock()
    End Sub

    Private Sub frmCompare_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' Only prints the client size to debug output.
        Debug.Print(Me.ClientSize.ToString)
    End Sub



End Class
