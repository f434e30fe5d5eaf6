' Fills in the charge-time and ignition-range input boxes on the setup form and lays them out with
' their labels. Each numeric box gets an allowed range, a display format, and a starting value
' converted from the ECU units stored in engineData. Its text is that value formatted with the
' box's own format string. Labels and boxes are placed in rows 30 units apart, with labels at the
' left edge and boxes to their right. The five charge-time rows start hidden, and the charge-time
' button is centred in its frame.
Partial Public Class frmSetup
    Inherits System.Windows.Forms.Form

    Private Sub setupChargeMethod()

        ' Row n sits at y = TopOffset + VSpacing * n, so rows 1 to 5 fall at 30, 60, 90, 120 and
        ' 150. Labels sit at x = 10 and boxes at x = 10 + 70 = 80.
        Dim LeftOffsetLabel As Single = 10
        Dim LeftOffsetText As Single = 70
        Dim TopOffset As Single = 0
        Dim VSpacing As Single = 30
        Dim TextBoxWidth As Single = 50

        ' Each of the five charge-time boxes accepts 0.5 to 10 and shows two decimals. It reads
        ' element n-1 of chargeTimeArray, and its Tag keeps that same index.
        With chargeTimeText1
            .myMinValue = 0.5
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = EcuUnitsToTime(engineData.chargeTimeArray(0))
            ' Text is built from myValue and is not set separately, so what is shown matches the
            ' converted value; 2.5 with "F2" shows "2.50".
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(LeftOffsetLabel + LeftOffsetText, TopOffset + VSpacing * 1)
            .Width = TextBoxWidth
            .TextAlign = HorizontalAlignment.Center
            .Tag = 0
        End With

        With chargeTimeText2
            .myMinValue = 0.5
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = EcuUnitsToTime(engineData.chargeTimeArray(1))
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(LeftOffsetLabel + LeftOffsetText, TopOffset + VSpacing * 2)
            .Width = TextBoxWidth
            .TextAlign = HorizontalAlignment.Center
            .Tag = 1
        End With

        With chargeTimeText3
            .myMinValue = 0.5
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = EcuUnitsToTime(engineData.chargeTimeArray(2))
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(LeftOffsetLabel + LeftOffsetText, TopOffset + VSpacing * 3)
            .Width = TextBoxWidth
            .TextAlign = HorizontalAlignment.Center
            .Tag = 2
        End With

        With chargeTimeText4
            .myMinValue = 0.5
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = EcuUnitsToTime(engineData.chargeTimeArray(3))
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(LeftOffsetLabel + LeftOffsetText, TopOffset + VSpacing * 4)
            .Width = TextBoxWidth
            .TextAlign = HorizontalAlignment.Center
            .Tag = 3
        End With

        With chargeTimeText5
            .myMinValue = 0.5
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = EcuUnitsToTime(engineData.chargeTimeArray(4))
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(LeftOffsetLabel + LeftOffsetText, TopOffset + VSpacing * 5)
            .Width = TextBoxWidth
            .TextAlign = HorizontalAlignment.Center
            .Tag = 4
        End With

        ' The leading space in " 8.0 Volts" pads it to the same width as the two-digit voltage
        ' labels. LabelToTextBoxOffset shifts each label vertically against the box in its row.
        chargeTimeLabel1.Text = " 8.0 Volts"
        chargeTimeLabel1.Location = New Point(LeftOffsetLabel, TopOffset + VSpacing * 1 + LabelToTextBoxOffset)
        chargeTimeLabel2.Text = "10.0 Volts"
        chargeTimeLabel2.Location = New Point(LeftOffsetLabel, TopOffset + VSpacing * 2 + LabelToTextBoxOffset)
        chargeTimeLabel3.Text = "12.0 Volts"
        chargeTimeLabel3.Location = New Point(LeftOffsetLabel, TopOffset + VSpacing * 3 + LabelToTextBoxOffset)
        chargeTimeLabel4.Text = "14.0 Volts"
        chargeTimeLabel4.Location = New Point(LeftOffsetLabel, TopOffset + VSpacing * 4 + LabelToTextBoxOffset)
        chargeTimeLabel5.Text = "16.0 Volts"
        chargeTimeLabel5.Location = New Point(LeftOffsetLabel, TopOffset + VSpacing * 5 + LabelToTextBoxOffset)

        ' Each label is given its own Font instance rather than sharing one.
        chargeTimeLabel1.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        chargeTimeLabel2.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        chargeTimeLabel3.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        chargeTimeLabel4.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        chargeTimeLabel5.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        ' All ten charge-time controls start hidden; only the button below is positioned to be
        ' seen in the frame.
        Me.chargeTimeLabel1.Visible = False
        Me.chargeTimeLabel2.Visible = False
        Me.chargeTimeLabel3.Visible = False
        Me.chargeTimeLabel4.Visible = False
        Me.chargeTimeLabel5.Visible = False
        Me.chargeTimeText1.Visible = False
        Me.chargeTimeText2.Visible = False
        Me.chargeTimeText3.Visible = False
        Me.chargeTimeText4.Visible = False
        Me.chargeTimeText5.Visible = False

        ' Centres the button. For a frame 200 wide and a button 100 wide, x = (200 - 100) / 2 =
        ' 50; the same is done vertically.
        ChargeTimeButton.Location = New Point((ChargeTimeFrame.Width - ChargeTimeButton.Width) / 2, (ChargeTimeFrame.Height - ChargeTimeButton.Height) / 2)

        ' The ignition rows reuse rows 1 and 2 of the same grid, with the maximum above the
        ' minimum.
        IgnRangeMax.Location = New Point(LeftOffsetLabel, TopOffset + VSpacing * 1 + LabelToTextBoxOffset)
        IgnRangeMin.Location = New Point(LeftOffsetLabel, TopOffset + VSpacing * 2 + LabelToTextBoxOffset)
        ' These y values omit TopOffset, which is 0 here, so they still line up with the label
        ' rows.
        IgnRangeTextMax.Location = New Point(LeftOffsetLabel + LeftOffsetText, VSpacing * 1)
        IgnRangeTextMin.Location = New Point(LeftOffsetLabel + LeftOffsetText, VSpacing * 2)

        ' The minimum ignition angle box allows -40 to 100 in whole degrees, while the maximum box
        ' below allows -20 to 100.
        With IgnRangeTextMin
            .myMinValue = -40
            .myMaxValue = 100
            .myFormat = "F0"
            .myValue = EcuUnitsToAngle(engineData.ignitionAngleMin)
            .Text = .myValue.ToString(.myFormat)
            .Width = TextBoxWidth
            .TextAlign = HorizontalAlignment.Center
        End With

        With IgnRangeTextMax
            .myMinValue = -20
            .myMaxValue = 100
            .myFormat = "F0"
            .myValue = EcuUnitsToAngle(engineData.ignitionAngleMax)
            .Text = .myValue.ToString(.myFormat)
            .Width = TextBoxWidth
            .TextAlign = HorizontalAlignment.Center
        End With

    End Sub


End Class
