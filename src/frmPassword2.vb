' Lets the user pick which password-protected features to remove, using up to 32 check boxes whose
' states map to the bits of four bytes. setupForm builds the boxes in four columns of eight,
' labels them from passwordFeatureArray, hides unlabeled ones, and adds Select All, Clear All and
' Done buttons. A single box change recomputes the bytes through updateBits. The bulk buttons set
' doNotCheckNowFlag to suppress the 32 per-box recalculations and call updateBits once at the end.
Option Strict On
Option Explicit On

Imports System.Math


Public Class frmPassword2

    Private myLabel As Label
    Private myCheckBox(31) As CheckBox
    Private myButton(2) As Button

    ''' <summary>
    ''' True only while a Select All or Clear All loop runs, so the CheckedChanged events raised by
    ''' that loop skip updateBits.
    ''' </summary>
    Private doNotCheckNowFlag As Boolean

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        doNotCheckNowFlag = False
        setupForm()

    End Sub

    Private Sub setupForm()

        Me.Text = "Password Features"
        myLabel = New Label
        Me.Controls.Add(myLabel)

        With myLabel
            .AutoSize = True
            .Font = New System.Drawing.Font("Arial", CSng(fontSize8), System.Drawing.FontStyle.Regular)
            .Text = "Select the features that password protection will remove."
            .Location = New Point(10, 10)
        End With

        ' Creates one box per bit, indexes 0 to 31, so passwordFeatureArray needs an entry for
        ' each of those indexes.
        For index As Integer = 0 To UBound(myCheckBox)

            myCheckBox(index) = New CheckBox
            Me.Controls.Add(myCheckBox(index))

            With myCheckBox(index)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", CSng(fontSize8), System.Drawing.FontStyle.Regular)
                .Text = passwordFeatureArray(index)
                AddHandler .CheckedChanged, AddressOf myCheckBox_CheckChanged
            End With
        Next index

        Dim top As Integer = myLabel.Bottom + 10

        ' Each column holds one byte, boxes 0-7, 8-15, 16-23 and 24-31, with columns 200 pixels
        ' apart.
        myCheckBox(0).Location = New Point(10, top)
        myCheckBox(8).Location = New Point(210, top)
        myCheckBox(16).Location = New Point(410, top)
        myCheckBox(24).Location = New Point(610, top)

        ' Each box goes 10 pixels below the previous one, using that box's AutoSize height, so
        ' positions must be set in ascending order within a column.
        For index As Integer = 1 To 7
            myCheckBox(index).Location = New Point(myCheckBox(index - 1).Left, myCheckBox(index - 1).Bottom + 10)
        Next index

        For index As Integer = 9 To 15
            myCheckBox(index).Location = New Point(myCheckBox(index - 1).Left, myCheckBox(index - 1).Bottom + 10)
        Next index

        For index As Integer = 17 To 23
            myCheckBox(index).Location = New Point(myCheckBox(index - 1).Left, myCheckBox(index - 1).Bottom + 10)
        Next index

        For index As Integer = 25 To 31
            myCheckBox(index).Location = New Point(myCheckBox(index - 1).Left, myCheckBox(index - 1).Bottom + 10)
        Next index

        ' hide empty checkboxes
        For index As Integer = 0 To UBound(myCheckBox)
            ' Hiding happens after layout, so a hidden box keeps its slot and each visible box
            ' stays in the row of its bit.
            If myCheckBox(index).Text = "" Then
                myCheckBox(index).Visible = False
            End If
        Next index

        For index As Integer = 0 To UBound(myButton)
            myButton(index) = New Button
            Me.Controls.Add(myButton(index))
            With myButton(index)
                .Width = 100
                .Font = New System.Drawing.Font("Arial", CSng(fontSize8), System.Drawing.FontStyle.Regular)
                ' Buttons go at x = 10, 210 and 410, 20 pixels below the last box of the first
                ' column.
                .Location = New Point(10 + 200 * index, myCheckBox(7).Bottom + 20)
                .Tag = index
                AddHandler .Click, AddressOf myButton_Click
            End With
        Next index

        myButton(0).Text = "Select All"
        myButton(1).Text = "Clear  All"
        myButton(2).Text = "Done"

    End Sub

    Private Sub myButton_Click(ByVal sender As Object, _
                           ByVal e As System.EventArgs)

        ' Tag holds the index set in setupForm, 0 to 2, which picks the action.
        Dim theButton As Integer = CInt(CType(sender, Button).Tag)

        Select Case theButton

            Case 0   ' Check All

                doNotCheckNowFlag = True
                For index As Integer = 0 To UBound(myCheckBox)
                    myCheckBox(index).Checked = True
                Next index

            Case 1   ' Clear All

                doNotCheckNowFlag = True
                For index As Integer = 0 To UBound(myCheckBox)
                    myCheckBox(index).Checked = False
                Next index

            Case 2   ' Done

                ' doNotCheckNowFlag is still False after Done, so no update follows the dispose.
                Me.Dispose()

        End Select

        If doNotCheckNowFlag Then
            doNotCheckNowFlag = False
            updateBits()

        End If

    End Sub

    ''' <summary>
    ''' Box 0 of a column is the lowest bit, e.g. boxes 0 and 2 checked give bitsByte0 = 1 + 4 = 5.
    ''' </summary>
    Private Sub updateBits()

        ' adds up the power of 2 for each byte
        ' depending on which check boxes are checked

        Dim bitsByte0 As Byte = 0
        Dim bitsByte1 As Byte
        Dim bitsByte2 As Byte
        Dim bitsByte3 As Byte

        For index As Integer = 0 To 7
            If myCheckBox(index).Checked Then
                bitsByte0 = CByte(bitsByte0 + 2 ^ index)
            End If
        Next index

        bitsByte1 = 0
        For index As Integer = 0 To 7
            If myCheckBox(index + 8).Checked Then
                ' Box index + 8 maps to bit index of the second byte: boxes 8 and 11 checked give
                ' 1 + 8 = 9. The sum never exceeds 255 because each power of 2 is added at most
                ' once.
                bitsByte1 = CByte(bitsByte1 + 2 ^ index)
            End If
        Next index

        bitsByte2 = 0
        For index As Integer = 0 To 7
            If myCheckBox(index + 16).Checked Then
                bitsByte2 = CByte(bitsByte2 + 2 ^ index)
            End If
        Next index

        bitsByte3 = 0
        For index As Integer = 0 To 7
            If myCheckBox(index + 24).Checked Then
                bitsByte3 = CByte(bitsByte3 + 2 ^ index)
            End If
        Next index

        ' The four bytes are written to debug output in hexadecimal through hex1 and are not kept
        ' after the method returns.
        Debug.Print("Bit = " & hex1(bitsByte0) & " " & hex1(bitsByte1) & " " & hex1(bitsByte2) & " " & hex1(bitsByte3))

    End Sub

    Private Sub myCheckBox_CheckChanged(ByVal sender As Object, _
                           ByVal e As System.EventArgs)

        ' A single user click updates at once. During bulk changes the button handler does one
        ' update afterward instead.
        If Not doNotCheckNowFlag Then
            updateBits()
        End If

    End Sub

End Class
