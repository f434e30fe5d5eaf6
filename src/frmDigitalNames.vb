' A settings window for naming seven digital inputs and ten digital outputs, each name up to eight
' characters. SetupWindow restores the saved position, builds the labels and text boxes once, then
' fills them from engineData. When a box loses focus, its text is trimmed and sized to eight
' characters. If the name changed, it is stored back in engineData as both a string and a byte
' array, then passed on through frmEthernet.WriteUserData and the matching update routine. Closing
' can be turned into hiding so the same instance is reused.
Imports System.Windows.Forms

Public Class frmDigitalNames
    ''' <summary>
    ''' Index into saveWindow and the value put in windowWithFocus; 69 for this form.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True until SetupFrame has built the controls; the LostFocus handlers do nothing while it is
    ''' set.
    ''' </summary>
    Private setupFlag As Boolean

    Private inFrame As MyFrameBox
    ''' <summary>
    ''' Bound 6 gives seven inputs, DI #1 to DI #7.
    ''' </summary>
    Private inLabel(6) As Label
    Private inText(6) As MyStringBox

    Private outFrame As MyFrameBox
    ''' <summary>
    ''' Bound 9 gives ten outputs, DO #1 to DO #10.
    ''' </summary>
    Private outLabel(9) As Label
    Private outText(9) As MyStringBox

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Text = "Setup Digital Input/Output Names"
        Me.Label1.Text = "(8 character max)"
        windowNumber = 69
        setupFlag = True
    End Sub
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 69
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close marks the window as not open, so closes for other reasons keep it open
        ' for the next session.
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' later SetupWindow calls reuse this instance.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            '  this prevents the window from being closed, just hides it.  Should be disposed during cleanup
            Me.Visible = False
        End If
    End Sub



    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' The saved top and left are applied only in the Normal state; the saved state itself is
        ' applied just after.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.ClientSize = New Point(330, 375)

        ' The controls are created on the first call only; later calls just refresh the text
        ' boxes.
        If (setupFlag = True) Then
            Me.SuspendLayout()
            SetupFrame()
            setupFlag = False
            loadData()
            Me.ResumeLayout()
        Else
            loadData()
        End If
        Me.Visible = True
    End Sub

    Public Sub SaveFormPosition()
        ' Size and position are stored only in the Normal state, so minimized or maximized bounds
        ' never overwrite them.
        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub


    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()
        Label1.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        ' Centres the caption horizontally. With a 330 wide client area and a 100 wide label, x =
        ' 165 - 50 = 115.
        Label1.Location = New Point((Me.ClientSize.Width / 2) - (Label1.Width / 2), 10)

        inFrame = New MyFrameBox
        Controls.Add(inFrame)
        inFrame.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        inFrame.Text = "Digital Inputs Names "

        For i As Integer = 0 To UBound(inLabel)
            inLabel(i) = New Label
            inFrame.Controls.Add(inLabel(i))
            With inLabel(i)
                .Text = "DI #" & i + 1
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                .AutoSize = True
                ' Rows are 30 apart starting at 25, so DI #7 sits at y = 205 inside the 330 high
                ' frame.
                .Location = New Point(10, 25 + i * 30)
            End With

            Dim y As Integer
            inText(i) = New MyStringBox
            inFrame.Controls.Add(inText(i))
            With inText(i)
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                ' Half the height difference centres the box on its label. A 20 high box beside a
                ' 14 high label is raised by 3.
                y = (.Height - inLabel(i).Height) / 2
                ' Every box uses the first label's right edge, so the boxes form one column.
                .Location = New Point(inLabel(0).Right + 10, inLabel(i).Top - y)
                .Width = 80
                ' The row index is read back from Tag by inTextLostFocus to pick the engineData
                ' entry.
                .Tag = i
                .TextAlign = HorizontalAlignment.Center
            End With
            AddHandler inText(i).LostFocus, AddressOf inTextLostFocus
        Next i
        With inFrame
            .Location = New Point(10, Label1.Bottom + 10)
            .Size = New Point(150, 330)
        End With


        outFrame = New MyFrameBox
        Controls.Add(outFrame)
        outFrame.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        outFrame.Text = "Digital Output Names"
        ' Placed from inFrame's right edge and sized like it, so inFrame must be laid out first.
        outFrame.Location = New Point(inFrame.Right + 10, inFrame.Top)
        outFrame.Width = inFrame.Width
        outFrame.Height = inFrame.Height

        For i As Integer = 0 To UBound(outLabel)
            outLabel(i) = New Label
            outFrame.Controls.Add(outLabel(i))
            With outLabel(i)
                .Text = "DO #" & i + 1
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                .AutoSize = True
                ' DO #10 sits at y = 295, still inside the copied 330 frame height.
                .Location = New Point(10, 25 + i * 30)
            End With

            Dim y As Integer
            outText(i) = New MyStringBox
            outFrame.Controls.Add(outText(i))
            With outText(i)
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                y = (.Height - outLabel(i).Height) / 2
                .Location = New Point(outLabel(0).Right + 10, outLabel(i).Top - y)
                .Width = 80
                .Tag = i
                .TextAlign = HorizontalAlignment.Center
            End With
            AddHandler outText(i).LostFocus, AddressOf outTextLostFocus
        Next i


    End Sub

    Private Sub loadData()
        For i As Integer = 0 To UBound(outLabel)
            ' Trim removes the padding added when a name is saved, so boxes show the bare name.
            outText(i).Text = Trim(engineData.digitalOutputName(i).nameString)
        Next i
        For i As Integer = 0 To UBound(inLabel)
            inText(i).Text = Trim(engineData.digitalInputName(i).nameString)
        Next i
    End Sub

    Private Sub UpdateAnalog()
        ' Rebuilds each input's nameString from its stored byte array before showing it; the loop
        ' bound comes from engineData, not from inText.
        For i As Integer = 0 To UBound(engineData.digitalInputName)
            engineData.digitalInputName(i).nameString = ByteArrayToString(engineData.digitalInputName(i).nameArray)
            inText(i).Text = Trim(engineData.digitalInputName(i).nameString)
        Next i
    End Sub

    Private Sub inTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If (setupFlag = False) Then
            Dim myText As MyStringBox = sender
            Const nameMax As Integer = 8
            Dim index As Integer = myText.Tag
            Dim s As String = myText.Text
            s = Trim(s)
            ' Shorter names go to pad with the eight-character limit. Longer ones are cut, so
            ' "ABCDEFGHIJ" becomes "ABCDEFGH"; an exact eight-character name passes unchanged.
            If (Len(s) < nameMax) Then
                s = pad(s, nameMax)
            Else : s = Strings.Left(s, nameMax)
            End If

            ' Only a real change is stored, written out and broadcast. Refocusing without editing
            ' does nothing.
            If (engineData.digitalInputName(index).nameString <> s) Then
                engineData.digitalInputName(index).nameString = s
                engineData.digitalInputName(index).nameArray = StringToByteArray(s)
                ' Reloading shows the trimmed, size-limited name in place of what was typed.
                loadData()
                frmEthernet.WriteUserData()
                updateDigitalInputNames()
            End If
        End If
    End Sub


    Private Sub outTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If (setupFlag = False) Then
            Dim myText As MyStringBox = sender
            Const nameMax As Integer = 8
            Dim index As Integer = myText.Tag
            Dim s As String = myText.Text
            s = Trim(s)
            If (Len(s) < nameMax) Then
                s = pad(s, nameMax)
            Else : s = Strings.Left(s, nameMax)
            End If

            ' Same rule as for inputs, applied to the output name at this Tag index.
            If (engineData.digitalOutputName(index).nameString <> s) Then
                engineData.digitalOutputName(index).nameString = s
                engineData.digitalOutputName(index).nameArray = StringToByteArray(s)
                loadData()
                frmEthernet.WriteUserData()
                updateDigitalOutputNames()
            End If
        End If
    End Sub


End Class
