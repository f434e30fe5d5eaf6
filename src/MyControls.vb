''' <summary>
''' Number box: the forms fill Text and read myValue, which is taken from Text when the box loses
''' focus, inside myMinValue to myMaxValue. Setting myValue does not change Text.
''' </summary>
Public Class MyTextBox
    Inherits TextBox

    Public myValue As Single
    Public myMinValue As Single = Single.MinValue
    Public myMaxValue As Single = Single.MaxValue
    Private formatString As String = "F1"

    Public Property myFormat() As String
        Get
            Return formatString
        End Get
        Set(ByVal value As String)
            formatString = value
        End Set
    End Property

    ''' <summary>
    ''' The number in Text, held inside the range; myValue when Text is not a number.
    ''' </summary>
    Public ReadOnly Property SingleValue() As Single
        Get
            Dim number As Single
            If Not Single.TryParse(Text, number) Then Return myValue
            Return Math.Min(Math.Max(number, myMinValue), myMaxValue)
        End Get
    End Property

    ' myValue is refreshed before the form's own LostFocus handler runs; a number out of range is
    ' shown as the limit it was held to.
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        Dim number As Single
        If Single.TryParse(Text, number) Then
            myValue = SingleValue
            If myValue <> number Then Text = myValue.ToString(formatString)
        End If
        MyBase.OnLostFocus(e)
    End Sub
End Class

''' <summary>
''' Drop-down list whose items are drawn with MyFormatFlag.
''' </summary>
Public Class MyComboBox
    Inherits ComboBox

    Public MyFormatFlag As TextFormatFlags = TextFormatFlags.Default

    Public Sub New()
        MyBase.New()
        DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        e.DrawBackground()
        If e.Index >= 0 Then
            TextRenderer.DrawText(e.Graphics, GetItemText(Items(e.Index)), e.Font, e.Bounds, e.ForeColor, MyFormatFlag Or TextFormatFlags.VerticalCenter)
        End If
        e.DrawFocusRectangle()
        MyBase.OnDrawItem(e)
    End Sub
End Class

''' <summary>
''' Group box whose frame is drawn in BorderColor.
''' </summary>
Public Class MyFrameBox
    Inherits GroupBox

    Public BorderColor As Color = Color.Black

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim textSize As Size = TextRenderer.MeasureText(Text, Font)
        Dim top As Integer = textSize.Height \ 2
        Using myPen As New Pen(BorderColor)
            e.Graphics.DrawRectangle(myPen, 0, top, Width - 1, Height - top - 1)
        End Using
        If Text <> "" Then
            Dim textRect As New Rectangle(6, 0, textSize.Width, textSize.Height)
            Using myBrush As New SolidBrush(BackColor)
                e.Graphics.FillRectangle(myBrush, textRect)
            End Using
            TextRenderer.DrawText(e.Graphics, Text, Font, textRect, ForeColor)
        End If
    End Sub
End Class

''' <summary>
''' Grid sized by its owner: the user adds and deletes no rows, and it shows no row or column headers.
''' </summary>
Public Class simpleGrid
    Inherits DataGridView

    Public Sub New()
        MyBase.New()
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        RowHeadersVisible = False
        ColumnHeadersVisible = False
    End Sub
End Class

''' <summary>
''' Grid that tells its CellEndEdit handler, through myEscKeyPressedFlag, that Esc cancelled the
''' edit. The flag stays set until the next edit begins. It shows row and column headers.
''' </summary>
Public Class MyOtherDataGridView
    Inherits simpleGrid

    Public myEscKeyPressedFlag As Boolean
    Public MyTypeFlag As Byte
    Public MyUnitFlag As Byte

    Public Sub New()
        MyBase.New()
        RowHeadersVisible = True
        ColumnHeadersVisible = True
    End Sub

    Protected Overrides Sub OnCellBeginEdit(ByVal e As DataGridViewCellCancelEventArgs)
        myEscKeyPressedFlag = False
        MyBase.OnCellBeginEdit(e)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape AndAlso IsCurrentCellInEditMode Then myEscKeyPressedFlag = True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape AndAlso IsCurrentCellInEditMode Then myEscKeyPressedFlag = True
        Return MyBase.ProcessDialogKey(keyData)
    End Function
End Class

Public Class MyDataGridView
    Inherits MyOtherDataGridView
End Class

Public Class MyStringBox
    Inherits TextBox
End Class

Public Class MyToolStripTextBox
    Inherits ToolStripTextBox
End Class

Public Class MyToolStripButton
    Inherits ToolStripButton
End Class

''' <summary>
''' Check box on a tool strip; Checked and CheckedChanged pass through to the hosted CheckBox.
''' </summary>
Public Class MyToolStripCheckBox
    Inherits ToolStripControlHost

    Public Event CheckedChanged As EventHandler

    Public Sub New()
        MyBase.New(New CheckBox())
        AddHandler CheckBoxControl.CheckedChanged, AddressOf OnCheckedChanged
    End Sub

    Public ReadOnly Property CheckBoxControl() As CheckBox
        Get
            Return CType(Control, CheckBox)
        End Get
    End Property

    Public Property Checked() As Boolean
        Get
            Return CheckBoxControl.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckBoxControl.Checked = value
        End Set
    End Property

    Private Sub OnCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent CheckedChanged(Me, e)
    End Sub
End Class
