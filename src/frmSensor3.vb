Option Explicit On

''' <summary>
''' Barometer advanced settings: whether the sensor is referenced to the manifold
''' (barometerRefToManifoldFlag) and the latch (barometerLatch) that holds the reading taken while
''' load, rpm and time are under barometerLoadMax, barometerRpmMax and barometerDelayTime. Shown
''' modal by frmSensor's Advanced button; OK sends the settings with WriteSetupBlock when any
''' changed, Cancel keeps the old ones.
''' </summary>
Public Class frmSensor3
    Inherits System.Windows.Forms.Form

    Private refCheckBox As CheckBox
    Private latchCheckBox As CheckBox
    ''' <summary>
    ''' Boxes 0-2 are max load, max rpm and delay time.
    ''' </summary>
    Private myText(2) As MyTextBox
    ''' <summary>
    ''' Label i and box i form row i: max load, max rpm, then delay time.
    ''' </summary>
    Private myLabel(2) As Label
    ''' <summary>
    ''' Button 0 is OK and button 1 is Cancel.
    ''' </summary>
    Private myButton(1) As Button

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Barometer - Advanced"
    End Sub

    ''' <summary>
    ''' Close only hides a dialog (Dispose inside ShowDialog leaves the owner disabled under Mono), so
    ''' the controls are built on the first show and every show reloads them.
    ''' </summary>
    Private Sub frmSensor3_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible = False Then Exit Sub
        ' A missing reference box marks the first show; later shows reuse the controls and only
        ' reload their values.
        If refCheckBox Is Nothing Then setupFrame()
        loadData()
    End Sub

    Private Sub setupFrame()
        Dim i As Integer

        refCheckBox = New CheckBox
        Me.Controls.Add(refCheckBox)
        With refCheckBox
            .AutoSize = True
            .Text = "Sensor Referenced to Manifold"
            .Location = New Point(10, 10)
        End With

        latchCheckBox = New CheckBox
        Me.Controls.Add(latchCheckBox)
        With latchCheckBox
            .AutoSize = True
            .Text = "Latch Barometer Reading"
            .Location = New Point(10, refCheckBox.Bottom + 10)
        End With

        ' Rows start 15 pixels below the latch box and are 30 apart; each box sits at x 170, 2
        ' pixels above its label so the text lines up.
        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            myLabel(i).AutoSize = True
            myLabel(i).Location = New Point(10, latchCheckBox.Bottom + 15 + i * 30)

            myText(i) = New MyTextBox
            Me.Controls.Add(myText(i))
            With myText(i)
                .Width = 80
                .TextAlign = HorizontalAlignment.Center
                .Location = New Point(170, myLabel(i).Top - 2)
            End With
        Next i
        myLabel(0).Text = "Max Load (%)"
        myLabel(1).Text = "Max RPM"
        myLabel(2).Text = "Delay Time (sec)"
        ' Load is limited to 0-100 % with one decimal, rpm to 0-20000 as a whole number, and delay
        ' to 0-600 s with one decimal.
        With myText(0)
            .myMinValue = 0
            .myMaxValue = 100
            .myFormat = "F1"
        End With
        With myText(1)
            .myMinValue = 0
            .myMaxValue = 20000
            .myFormat = "F0"
        End With
        With myText(2)
            .myMinValue = 0
            .myMaxValue = 600
            .myFormat = "F1"
        End With

        For i = 0 To UBound(myButton)
            myButton(i) = New Button
            Me.Controls.Add(myButton(i))
            myButton(i).Width = 75
            myButton(i).Top = myText(2).Bottom + 20
        Next i
        myButton(0).Text = "OK"
        myButton(1).Text = "Cancel"
        myButton(0).Left = 20
        ' All three boxes share the same x position and width, so the first box's right edge
        ' stands for the whole column when Cancel is right-aligned and the width is set.
        myButton(1).Left = myText(0).Right - myButton(1).Width
        AddHandler myButton(0).Click, AddressOf myDoneButtonClick
        AddHandler myButton(1).Click, AddressOf myCancelButtonClick

        Me.ClientSize = New Size(myText(0).Right + 20, myButton(0).Bottom + 10)
    End Sub

    Private Sub loadData()
        ' Any nonzero flag shows as checked, but OK writes back 1 or 0, so a stored 2 becomes 1
        ' and counts as a change.
        refCheckBox.Checked = (engineData.barometerRefToManifoldFlag > 0)
        latchCheckBox.Checked = (engineData.barometerLatch > 0)

        myText(0).myValue = EcuUnitsToPercent(engineData.barometerLoadMax)
        ' Max rpm is shown in raw units, with no conversion applied, unlike load and delay.
        myText(1).myValue = engineData.barometerRpmMax
        myText(2).myValue = EcuUnitsToTime(engineData.barometerDelayTime)
        For i As Integer = 0 To UBound(myText)
            myText(i).Text = myText(i).myValue.ToString(myText(i).myFormat)
        Next i
    End Sub

    Private Sub myDoneButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim changeFlag As Boolean = False
        Dim flag As Byte
        Dim value As Short
        Dim valueu16 As UShort

        ' Checked maps to 1 and unchecked to 0, and the result is compared with the stored byte.
        flag = If(refCheckBox.Checked, 1, 0)
        If flag <> engineData.barometerRefToManifoldFlag Then
            engineData.barometerRefToManifoldFlag = flag
            changeFlag = True
        End If

        flag = If(latchCheckBox.Checked, 1, 0)
        If flag <> engineData.barometerLatch Then
            engineData.barometerLatch = flag
            changeFlag = True
        End If

        ' Load is compared in ECU units, so an entry that converts to the stored value does not
        ' mark a change.
        value = PercentToEcuUnits(myText(0).SingleValue)
        If value <> engineData.barometerLoadMax Then
            engineData.barometerLoadMax = value
            changeFlag = True
        End If

        ' CUShort rounds the entry to a whole rpm, so 3500.4 becomes 3500; the box's 0-20000 limit
        ' keeps it within UShort.
        valueu16 = CUShort(myText(1).SingleValue)
        If valueu16 <> engineData.barometerRpmMax Then
            engineData.barometerRpmMax = valueu16
            changeFlag = True
        End If

        ' The delay is converted to ECU time units before it is compared, just like the load.
        valueu16 = TimeToEcuUnits(myText(2).SingleValue)
        If valueu16 <> engineData.barometerDelayTime Then
            engineData.barometerDelayTime = valueu16
            changeFlag = True
        End If

        ' WriteSetupBlock runs only when at least one of the five settings changed; closing
        ' happens either way.
        If changeFlag = True Then
            WriteSetupBlock()
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel leaves engineData as it was, and the next show reloads from it.
    ''' </summary>
    Private Sub myCancelButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

End Class
