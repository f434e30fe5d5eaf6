''' <summary>
''' A DataGridView subclass that shows a fixed, read-only grid of light blue cells with no headers
''' or scroll bars, and paints every cell itself. The constructor sets several properties twice, and
''' the later value wins, so ShowCellToolTips ends True and AllowUserToResizeColumns ends False. For
''' each cell, OnCellPainting fills the background, draws thick black divider lines, and then
''' centres the value's text in the cell.
''' </summary>
Public Class displayGrid
    Inherits DataGridView

    Sub New()
        Visible = False
        EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        ShowEditingIcon = False     'This actually works allows you to remove the small icon in the first row of the column.
        ShowRowErrors = False
        ShowCellToolTips = False
        ShowCellErrors = False
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToResizeColumns = True
        AllowUserToResizeRows = False
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        EnableHeadersVisualStyles = False

        AutoSize = False
        AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

        MultiSelect = False
        DoubleBuffered = True

        Enabled = True
        DefaultCellStyle.BackColor = Color.LightBlue
        DefaultCellStyle.ForeColor = Color.Black
        ' The selection colours match the normal colours, so a selected cell looks the same as
        ' every other cell.
        DefaultCellStyle.SelectionBackColor = DefaultCellStyle.BackColor
        DefaultCellStyle.SelectionForeColor = DefaultCellStyle.ForeColor
        DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        RowHeadersVisible = False
        ColumnHeadersVisible = False
        Me.ReadOnly = True
        Visible = True
        ' The grid starts at one column by one row, and code that uses it can change ColumnCount
        ' and RowCount afterwards.
        ColumnCount = 1
        RowCount = 1
        ScrollBars = ScrollBars.None
        ShowCellToolTips = True
        AllowUserToResizeColumns = False
        AllowUserToResizeRows = False
    End Sub

    Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)
        Dim bBackcolour As New SolidBrush(e.CellStyle.BackColor)
        Dim striptingPen As New Pen(Color.Black, 4.0F)
        Dim bForecolour As New SolidBrush(e.CellStyle.ForeColor)
        Dim sFormat As New StringFormat
        Try
            ' Marking the event handled before drawing stops the default cell painting from
            ' drawing over these strokes.
            e.Handled = True
            e.Graphics.FillRectangle(bBackcolour, e.CellBounds)
            ' Every row except the last gets a 4-pixel line along its bottom edge, so the grid's
            ' outer bottom stays plain.
            If e.RowIndex <> (RowCount - 1) Then
                e.Graphics.DrawLine(striptingPen, _
                                    e.CellBounds.Left, _
                                    e.CellBounds.Bottom - 1, _
                                    e.CellBounds.Right, _
                                    e.CellBounds.Bottom - 1)
            End If

        '' STRIPE

            If e.ColumnIndex Mod 2 = 1 And (e.ColumnIndex <> (ColumnCount - 1)) Then
                ' With 4 columns, the odd indices are 1 and 3, but 3 is the last column, so only
                ' column 1 gets a right-edge line. This groups the columns in pairs as 0-1 | 2-3.
                e.Graphics.DrawLine(striptingPen, _
                                   e.CellBounds.Right - 2, _
                                   e.CellBounds.Top - 1, _
                                   e.CellBounds.Right - 2, _
                                   e.CellBounds.Bottom - 1)
            End If
            ' Centring on both axes places the text in the middle of the cell bounds, matching the
            ' MiddleCenter alignment set in the constructor.
            sFormat.Alignment = StringAlignment.Center
            sFormat.LineAlignment = StringAlignment.Center
            e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, _
                                        bForecolour, _
                                        e.CellBounds, sFormat)
        Catch
        Finally
            ' The brushes, pen and format are created on every paint call. The Finally block
            ' releases them even when drawing throws, and the empty Catch discards that error.
            bBackcolour.Dispose()
            striptingPen.Dispose()
            bForecolour.Dispose()
            sFormat.Dispose()
        End Try

        If e.Handled = False Then
            MyBase.OnCellPainting(e)
        End If

    End Sub

End Class
