''' <summary>
''' A DataGridView preset as a fixed display table: it starts hidden, shows no row or column
''' headers, lets users resize columns but not rows or header sizes, and blocks adding or deleting
''' rows. Cell colours and centred alignment are set here as defaults, and selected cells keep the
''' same colours so a selection is not visible.
''' </summary>
Public Class statusGrid
    Inherits DataGridView

    Public Sub New()
        MyBase.New()

        ' Starts hidden, so the owner must set Visible itself.
        visible = False
        Me.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.ShowEditingIcon = False
        Me.ShowRowErrors = False
        Me.ShowCellToolTips = False
        Me.ShowCellErrors = False
        Me.AllowUserToAddRows = False
        Me.AllowUserToDeleteRows = False
        Me.AllowUserToResizeColumns = True
        Me.AllowUserToResizeRows = False
        Me.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        Me.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Me.EnableHeadersVisualStyles = False
        Me.AutoSize = False
        Me.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Me.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        Me.multiSelect = False
        Me.DoubleBuffered = True
        Me.Enabled = True
        Me.defaultCellStyle.BackColor = Color.LightBlue
        Me.defaultCellStyle.ForeColor = Color.Black
        ' The selection colours are copied from the normal colours, so a clicked cell looks the
        ' same as the others.
        Me.defaultCellStyle.SelectionBackColor = Me.defaultCellStyle.BackColor
        Me.defaultCellStyle.SelectionForeColor = Me.defaultCellStyle.forecolor
        Me.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        ' With both header bars hidden, frmStatus1 writes its own header text into data row 0.
        Me.RowHeadersVisible = False
        Me.ColumnHeadersVisible = False
    End Sub

End Class
