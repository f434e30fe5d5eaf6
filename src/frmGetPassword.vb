''' <summary>
''' Shows a password prompt and stores what the user types as a fixed-width guess in
''' frmGlobal.arrayData.passwordGuessArray. The constructor calls setupFrame, which lays out the
''' controls, sizes the form to the measured prompt text and sets a blank default guess. When the
''' text box loses focus, its text is cut or padded to eight characters and written to the same
''' array.
''' </summary>
Public Class frmGetPassword

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call setupFrame()
    End Sub

    Private Sub setupFrame()
        Dim textSize As SizeF
        Using g As Graphics = Me.CreateGraphics
            textSize = g.MeasureString(getPasswordText, Label1.Font)
        End Using
        Me.TextBox1.Text = ""
        ' Eight spaces in UTF-16 give 16 bytes, so the guess stays blank unless the text box loses
        ' focus.
        frmGlobal.arrayData.passwordGuessArray = System.Text.Encoding.Unicode.GetBytes(Space(8))

        Me.Text = "Password"
        Me.Label1.Text = getPasswordText

        Me.Label1.Location = New Point(10, 10)

        Dim VerticalLocation As Integer
        VerticalLocation = Me.Label1.Bottom + 10

        Me.Label2.Location = New Point(10, (VerticalLocation + frmGlobal.LabelToTextBoxOffset))

        Dim pictureBoxLocationHorizontal As Integer
        pictureBoxLocationHorizontal = Me.Label2.Right + 10
        Me.TextBox1.Location = New Point(pictureBoxLocationHorizontal, VerticalLocation)

        VerticalLocation = Me.Label2.Bottom + 10
        Me.Button1.Top = VerticalLocation

        ' The width is the measured prompt text plus a 10-pixel margin on each side.
        Me.ClientSize = New Point(textSize.Width + 20, Me.Button1.Bottom + 10)
        Me.Button1.Left = Me.Width / 2 - Me.Button1.Width / 2
        Me.Button1.TabStop = True
        Me.TextBox1.TabStop = True
    End Sub

    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyValue = 13 Then
            ' Moving focus first raises LostFocus, which stores the text before the form closes.
            System.Windows.Forms.SendKeys.SendWait("{TAB}")
            Me.Close()
        End If
    End Sub

    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        Dim tempString As String

        tempString = Me.TextBox1.Text
        If tempString.Length > 8 Then
            tempString = Mid(tempString, 1, 8)
        End If
        ' For example, "abc" gets five spaces, while "abcdefghij" is cut to "abcdefgh".
        tempString = tempString & Space(8 - tempString.Length)

        arrayData.passwordGuessArray = System.Text.Encoding.Unicode.GetBytes(tempString)
    End Sub
End Class
