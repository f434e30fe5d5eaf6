Option Explicit On

''' <summary>
''' Lambda transport delay against load: four points of lambdaTransportLoad and
''' lambdaTransportValue. Opened by frmLambda's Configure button; each change is sent with
''' WriteLambda. It has no saveWindow slot, so it is not reopened with the other windows.
''' </summary>
Public Class frmLambda2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Boxes 0-3 are the loads and 4-7 the transport values of points 1-4.
    ''' </summary>
    Private myText(7) As MyTextBox
    Private myLabel(5) As Label
    Private setupFlag As Boolean = True

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Lambda Transport Delay"
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Hidden rather than disposed, so frmLambda can show it again.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Show() is the only opener, so the controls are built on the first show and every show
    ''' reloads them from engineData.
    ''' </summary>
    Private Sub frmVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible = True Then
            setupFlag = True
            If myText(0) Is Nothing Then setupForm()
            loadData()
            setupFlag = False
        End If
    End Sub

    Private Sub setupForm()
        Dim i As Integer

        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            myLabel(i).AutoSize = True
            myLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Next i
        myLabel(1).Text = "Transport Delay (rev)"
        myLabel(0).Location = New Point(10, 40)
        myLabel(1).Location = New Point(10, 70)

        For i = 0 To UBound(myText)
            myText(i) = New MyTextBox
            Me.Controls.Add(myText(i))
            With myText(i)
                .Tag = i
                .Width = 70
                .TextAlign = HorizontalAlignment.Center
                .Location = New Point(150 + (i Mod 4) * 80, myLabel(i \ 4).Top - LabelToTextBoxOffset)
                AddHandler .LostFocus, AddressOf myText_LostFocus
            End With
        Next i

        ' Point headings above the columns.
        For i = 0 To 3
            myLabel(i + 2).Text = "Point " & (i + 1)
            myLabel(i + 2).Location = New Point(myText(i).Left + 10, 12)
            ' Same range and format as frmLambda's single transport box.
            With myText(i + 4)
                .myMinValue = 0
                .myMaxValue = 10000
                .myFormat = "F0"
            End With
            With myText(i)
                .myMinValue = 0
                .myMaxValue = 600
                .myFormat = "F1"
            End With
        Next i

        Me.ClientSize = New Size(myText(3).Right + 10, myText(7).Bottom + 15)
    End Sub

    ''' <summary>
    ''' The load units follow engineData.loadType, as frmLambda's Min/Max Load boxes do.
    ''' </summary>
    Private Sub loadData()
        Dim i As Integer
        Dim unitString As String = ""

        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                unitString = "(%)"
            Case LOAD_TYPE_MAP
                If engineData.systemPressureType = 0 Then
                    unitString = "(psi)"
                Else
                    unitString = "(kPa)"
                End If
            Case LOAD_TYPE_MAF
                unitString = "(g/rev)"
        End Select
        myLabel(0).Text = "Load " & unitString

        For i = 0 To 3
            Select Case engineData.loadType
                Case LOAD_TYPE_TPS
                    myText(i).myValue = EcuUnitsToPercent(engineData.lambdaTransportLoad(i))
                Case LOAD_TYPE_MAP
                    myText(i).myValue = EcuUnitsToPressure(engineData.lambdaTransportLoad(i))
                Case LOAD_TYPE_MAF
                    myText(i).myValue = EcuUnitsToGramsPerRev(engineData.lambdaTransportLoad(i))
            End Select
            myText(i).Text = myText(i).myValue.ToString(myText(i).myFormat)
            myText(i + 4).myValue = engineData.lambdaTransportValue(i)
            myText(i + 4).Text = myText(i + 4).myValue.ToString(myText(i + 4).myFormat)
        Next i
    End Sub

    Private Sub myText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index, i As Integer
        Dim spValue As Single
        Dim value As Short

        If setupFlag = False Then
            index = CType(sender, MyTextBox).Tag
            i = index Mod 4
            spValue = myText(index).SingleValue
            value = CShort(spValue)

            If index < 4 Then
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        value = PercentToEcuUnits(spValue)
                    Case LOAD_TYPE_MAP
                        value = PressureToEcuUnits(spValue)
                    Case LOAD_TYPE_MAF
                        value = GramsPerRevToEcuUnits(spValue)
                End Select
                If value <> engineData.lambdaTransportLoad(i) Then
                    engineData.lambdaTransportLoad(i) = value
                    WriteLambda()
                End If
            Else
                If value <> engineData.lambdaTransportValue(i) Then
                    engineData.lambdaTransportValue(i) = value
                    WriteLambda()
                End If
            End If

            ' Shows the value as stored, after rounding to ECU units.
            setupFlag = True
            loadData()
            setupFlag = False
        End If
    End Sub

End Class
