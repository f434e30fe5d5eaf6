''' <summary>
''' Lists the TPS auto-calibration steps and, if an info light output is configured, lets the user
''' enable auto cal. setup builds twelve stacked labels, fills in the step texts and scans the
''' digital outputs for an info light. The result, kept in infoLightFlag, decides whether the form
''' offers Yes/No or a red warning with a single Ok. The click handlers read that flag, so setup
''' must run first, and every button closes the form.
''' </summary>
Public Class frmTps1

    ''' <summary>
    ''' Set in setup and read by Button1_Click to decide whether clicking it enables auto cal or
    ''' only closes.
    ''' </summary>
    Dim infoLightFlag As Boolean
    ''' <summary>
    ''' Indexes 0 to 9 hold the steps, 10 is a blank spacer and 11 is the prompt or warning line.
    ''' </summary>
    Dim myLabel(0 To 11) As Label

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Call setup()
    End Sub

    Private Sub setup()
        Dim I As Integer

        'populate the labels, add them to the form, and set to auto size
        For I = 0 To UBound(myLabel)
            myLabel(I) = New Label
            Me.Controls.Add(myLabel(I))
            With myLabel(I)
                .AutoSize = True
            End With
        Next

        ' The size is set before the buttons are placed because their positions are computed from
        ' ClientSize.
        Me.Size = New Point(400, 380)

        myLabel(0).Location = New Point(10, 20)
        ' Positions are set before any text is assigned, so the spacing comes from each label's
        ' height at that moment.
        For I = 1 To UBound(myLabel)
            myLabel(I).Location = New Point(myLabel(I - 1).Left, myLabel(I - 1).Bottom + 10)
        Next

        'set the text for the labels
        Me.Text = "TPS Auto Cal Steps"
        myLabel(0).Text = " 1 - Press Yes to Enable TPS Auto Cal"
        myLabel(1).Text = " 2 - Power off the ECU"
        myLabel(2).Text = " 3 - Set TPS to fully closed position"
        myLabel(3).Text = " 4 - Power on the ECU (the info light will flash and the engine will NOT start)"
        myLabel(4).Text = " 5 - Set TPS to fully open position (hold for 1 sec)"
        myLabel(5).Text = " 6 - Set TPS to fully closed position (hold for 1 sec)"
        myLabel(6).Text = " 7 - Set TPS to fully open position (hold for 1 sec)"
        myLabel(7).Text = " 8 - Set TPS to fully closed position (hold for 1 sec)"
        myLabel(8).Text = " 9 - The info light will go off"
        myLabel(9).Text = "10 - Power off the ECU (the TPS is now calibrated)"
        myLabel(10).Text = ""


        'set the info light flag
        infoLightFlag = False
        ' Checks every digital output; one match is enough to set the flag, and none leaves it
        ' False.
        For I = 0 To UBound(engineData.digitalOutputType)
            If engineData.digitalOutputType(I) = DIGITAL_OUTPUT_TYPE_INFO_LIGHT Then infoLightFlag = True
        Next

        myLabel(11).Font = New Font("Arial", fontSize10, FontStyle.Regular)

        If infoLightFlag = True Then

            myLabel(11).Text = "Enable TPS Auto Cal?"

            Button1.Text = "Yes"
            Button2.Text = "No"

            ' The two buttons sit 10 px either side of the horizontal center, with their bottoms
            ' 20 px above the client area's bottom.
            Button1.Location = New Point(Me.ClientSize.Width / 2 - Button1.Width - 10, Me.ClientSize.Height - Button1.Height - 20)
            Button2.Location = New Point(Me.ClientSize.Width / 2 + 10, Me.ClientSize.Height - Button1.Height - 20)
        Else
            ' Greys out the step labels 0 to 10, leaving only the warning on label 11 at full
            ' strength.
            For I = 0 To 10
                myLabel(I).Enabled = False
            Next
            myLabel(11).ForeColor = Color.Red
            myLabel(11).Text = "The Info Light must be configured to use TPS Auto Cal."

            Button1.Text = "Ok"
            Button2.Text = ""

            Button1.Location = New Point(Me.ClientSize.Width / 2 - Button1.Width / 2, Me.ClientSize.Height - Button1.Height - 20)
            Button2.Visible = False
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        ' In the warning case the Ok button skips the reset and the message and only closes the
        ' form.
        If infoLightFlag = True Then
            Call frmEthernet.ResetEventCounters(11)
            frmMain.myMsgBox("TPS Auto Cal Enabled!" & vbCrLf & "Please Power Off the ECU.", myMsgBoxType.Ok)
        End If
        Me.Dispose()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Me.Dispose()
    End Sub

End Class
