Option Explicit On

''' <summary>
''' User-defined MAF calibration: 16 points of sensor voltage (mafSensorVoltageCal) against air
''' flow (mafSensorGramsPerSecCal). Shown modal by frmSensor's Calibrate button; Calibrate stores
''' the points and sends them with WriteMaf when any changed, Cancel keeps the old ones.
''' </summary>
Public Class frmSensor2
    Inherits System.Windows.Forms.Form

    Private Const POINTS As Integer = 16
    ''' <summary>
    ''' Boxes 0-15 are the voltages and 16-31 the air flows of points 1-16.
    ''' </summary>
    Private myText(2 * POINTS - 1) As MyTextBox
    Private myLabel(POINTS + 1) As Label
    Private myButton(1) As Button

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "MAF Sensor - User Calibration"
    End Sub

    ''' <summary>
    ''' Close only hides a dialog (Dispose inside ShowDialog leaves the owner disabled under Mono), so
    ''' the controls are built on the first show and every show reloads them.
    ''' </summary>
    Private Sub frmSensor2_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Hiding the dialog also raises VisibleChanged, so returning here stops a close from
        ' reloading the boxes as the window goes away.
        If Me.Visible = False Then Exit Sub
        ' An empty first box marks the first show; after that the same controls are reused and
        ' only their values are refreshed.
        If myText(0) Is Nothing Then setupFrame()
        loadData()
    End Sub

    Private Sub setupFrame()
        Dim i As Integer

        ' Labels 0-15 name the point rows; labels 16 and 17 are the two column headings placed
        ' above the voltage and air flow columns.
        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            myLabel(i).AutoSize = True
        Next i
        myLabel(POINTS).Text = "Voltage (V)"
        myLabel(POINTS + 1).Text = "Air Flow (g/sec)"
        myLabel(POINTS).Location = New Point(90, 10)
        myLabel(POINTS + 1).Location = New Point(190, 10)

        ' Rows start at 40 pixels and are 26 apart, so Point 16 sits at 40 + 15 * 26 = 430.
        For i = 0 To POINTS - 1
            myLabel(i).Text = "Point " & (i + 1)
            myLabel(i).Location = New Point(10, 40 + i * 26)
        Next i

        For i = 0 To UBound(myText)
            myText(i) = New MyTextBox
            Me.Controls.Add(myText(i))
            With myText(i)
                .Width = 80
                .TextAlign = HorizontalAlignment.Center
                ' Voltage boxes accept 0-5 V with three decimals, while air flow boxes accept
                ' 0-650 g/sec with two decimals and sit on the row of point i - POINTS, so box 20
                ' is beside Point 5.
                If i < POINTS Then
                    .myMinValue = 0
                    .myMaxValue = 5
                    .myFormat = "F3"
                    .Location = New Point(80, myLabel(i).Top - 2)
                Else
                    .myMinValue = 0
                    .myMaxValue = 650
                    .myFormat = "F2"
                    .Location = New Point(190, myLabel(i - POINTS).Top - 2)
                End If
            End With
        Next i

        For i = 0 To UBound(myButton)
            myButton(i) = New Button
            Me.Controls.Add(myButton(i))
            myButton(i).Width = 75
            ' The last voltage box shares its row with the last air flow box, so both buttons end
            ' up 15 pixels below the bottom row.
            myButton(i).Top = myText(POINTS - 1).Bottom + 15
        Next i
        myButton(0).Text = "Calibrate"
        myButton(1).Text = "Cancel"
        myButton(0).Left = 20
        ' This lines up Cancel's right edge with the right edge of the air flow column.
        myButton(1).Left = myText(UBound(myText)).Right - myButton(1).Width
        AddHandler myButton(0).Click, AddressOf myDoneButtonClick
        AddHandler myButton(1).Click, AddressOf myCancelButtonClick

        ' The window's size comes from the laid-out controls: 20 pixels right of the air flow
        ' column and 10 below the buttons.
        Me.ClientSize = New Size(myText(UBound(myText)).Right + 20, myButton(0).Bottom + 10)
    End Sub

    Private Sub loadData()
        Dim i As Integer

        ' Each show overwrites whatever a cancelled earlier show left in the boxes, by converting
        ' the stored ECU units back to volts and g/sec and formatting them with each box's own
        ' format.
        For i = 0 To POINTS - 1
            myText(i).myValue = EcuUnitsToVolts(engineData.mafSensorVoltageCal(i))
            myText(i).Text = myText(i).myValue.ToString(myText(i).myFormat)
            myText(i + POINTS).myValue = EcuUnitsToGramsPerSec(engineData.mafSensorGramsPerSecCal(i))
            myText(i + POINTS).Text = myText(i + POINTS).myValue.ToString(myText(i + POINTS).myFormat)
        Next i
    End Sub

    Private Sub myDoneButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer
        Dim value As Short
        Dim changeFlag As Boolean = False

        ' Each value is converted back to ECU units before the comparison, so an edit that rounds
        ' to the stored unit counts as unchanged; changed values go straight into engineData
        ' before WriteMaf reads them.
        For i = 0 To POINTS - 1
            value = VoltsToEcuUnits(myText(i).SingleValue)
            If value <> engineData.mafSensorVoltageCal(i) Then
                engineData.mafSensorVoltageCal(i) = value
                changeFlag = True
            End If
            value = GramsPerSecToEcuUnits(myText(i + POINTS).SingleValue)
            If value <> engineData.mafSensorGramsPerSecCal(i) Then
                engineData.mafSensorGramsPerSecCal(i) = value
                changeFlag = True
            End If
        Next i

        ' WriteMaf runs only if at least one of the 32 values differs, but the dialog closes
        ' either way.
        If changeFlag = True Then
            WriteMaf()
        End If
        Me.Close()
    End Sub

    Private Sub myCancelButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Cancel leaves engineData untouched, and the next show reloads from it, discarding these
        ' edits.
        Me.Close()
    End Sub

End Class
