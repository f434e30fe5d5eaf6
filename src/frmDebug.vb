''' <summary>
''' Debug window that appends text and hex dumps of byte blocks to one text box, with buttons to
''' clear it or copy the selected text. displaySendBlock and displayReceiveBlock put a label on its
''' own line through displayString, then dump the block with displayArray; each append repaints the
''' form at once.
''' </summary>
Public Class frmDebug

    Public Sub New()

        InitializeComponent()

        TextBox1.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        Me.DoubleBuffered = True
        Me.Text = "Debug"

    End Sub

    Public Sub clearScreen()

        TextBox1.Text = ""

    End Sub

    Public Sub displayString(tmpStr As String, Optional newLine As Boolean = True)

        ' The whole text is reassigned on each call, and Refresh repaints immediately so the
        ' output appears before the caller returns.
        TextBox1.Text = TextBox1.Text & tmpStr
        If newLine Then TextBox1.Text = TextBox1.Text & vbCrLf
        Me.Refresh()

    End Sub

    Public Sub displayArray(data() As Byte)

        ' Display Array.
        Dim tmpStr As String
        Dim max, i, lineCount As Integer

        tmpStr = ""
        max = data.Length - 1
        i = 0
        For i = 0 To data.Length - 1
            ' Each byte becomes its hex1 text padded with spaces, and a line break follows every
            ' byte whose index mod 16 is 15; for example, 20 bytes give a row of 16 and a row of
            ' 4.
            tmpStr = tmpStr & " " & hex1(data(i)) & " "
            ' Add carriage return/line feed.
            Math.DivRem(i, 16, lineCount)
            If lineCount = 15 Then tmpStr &= vbNewLine
        Next
        TextBox1.Text = TextBox1.Text & tmpStr & vbNewLine
        Me.Refresh()

    End Sub

    Private Sub frmDebug_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Set form x/y.
        Me.Location = New Point(0, 0)
        Me.Size = New Point(525, 600)

        moveForm()

        TextBox1.Text = ""
        Button1.Text = "Clear Screen"
        Button2.Text = "Copy"

    End Sub

    Private Sub moveForm()

        ' Move buttons.
        Button1.Location = New Point(10, 10)
        Button2.Location = New Point(Button1.Right + 10, 10)


        ' Move text box - bottom half of screen.
        TextBox1.Location = New Point(0, Button1.Bottom + 10)
        ' The text box fills the client area below the buttons, and Resize reruns this so it
        ' follows the form's size.
        TextBox1.Size = New Point(Me.ClientSize.Width, Me.ClientSize.Height - TextBox1.Top)

    End Sub

    Private Sub frmDebug_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        moveForm()
    End Sub

    Public Sub displaySendBlock(tmpStr As String, data() As Byte)

        displayString("send " & tmpStr & ": ")
        displayArray(data)

    End Sub

    Public Sub displayReceiveBlock(tmpStr As String, data() As Byte)

        displayString("receive " & tmpStr & ": ")
        displayArray(data)

    End Sub

    ' Handle resize.
    Private Sub frmDebug_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        clearScreen()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        ' Copy to clipboard.
        TextBox1.Copy()

    End Sub

End Class
