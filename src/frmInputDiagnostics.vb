Option Explicit On

''' <summary>
''' Input Diagnostics window (window 22): one row per digital input with its name, its state
''' (realTimeData.digitalInput), its bit in realTimeData.inputStatus and its measured frequency.
''' </summary>
Public Class frmInputDiagnostics
    Inherits System.Windows.Forms.Form
    Dim windowNumber As Integer
    Dim grid As New statusGrid

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 22
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                Handles Me.FormClosing

        ' Only a close by the user clears the open flag.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' Cancelling keeps the form alive, so SetupWindow can show the same instance again.
        If overrideDisposeFlag = True Then
            e.Cancel = True ' don't close the window
            Me.Visible = False
        End If

    End Sub

    Public Sub New()

        MyBase.New()
        ' The grid is set up first, as setting the font below can raise Resize.
        Me.Controls.Add(grid)
        grid.ColumnCount = 4
        grid.RowCount = 8
        grid.ReadOnly = True
        grid.Visible = True
        ' Row 0 holds the titles.
        grid.Item(0, 0).Value = "Input"
        grid.Item(1, 0).Value = "State"
        grid.Item(2, 0).Value = "Status Bit"
        grid.Item(3, 0).Value = "Frequency"

        Me.Text = "Input Diagnostics"
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.Manual
        Me.DoubleBuffered = True

        windowNumber = 22

    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        UpdateValues()

    End Sub

    Public Sub SaveFormPosition()

        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Dim j As Integer

        ' The grid fills the client area with 10-pixel margins and the columns share its width.
        grid.Location = New Point(10, 10)
        grid.Width = Me.ClientSize.Width - 20
        grid.Height = Me.ClientSize.Height - 20
        For j = 0 To grid.ColumnCount - 1
            grid.Columns(j).Width = (grid.Width - 3) \ grid.ColumnCount
        Next j

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' ResizeEnd is also raised after a move, so a dragged window saves its new position.
        SaveFormPosition()
        Refresh()
    End Sub

    ''' <summary>
    ''' Refreshes the seven input rows from realTimeData; called by frmMain's real-time refresh.
    ''' </summary>
    Public Sub UpdateValues()

        Dim i As Integer
        Dim bitMask As Byte

        For i = 0 To 6
            ' Bit i of inputStatus belongs to input i, as in frmDisplay's input indicators.
            bitMask = 2 ^ i
            grid.Item(0, i + 1).Value = engineData.digitalInputName(i).nameString
            If realTimeData.digitalInput(i) > 0 Then
                grid.Item(1, i + 1).Value = "On"
                grid.Item(1, i + 1).Style.BackColor = Color.LimeGreen
            Else
                grid.Item(1, i + 1).Value = "Off"
                grid.Item(1, i + 1).Style.BackColor = grid.DefaultCellStyle.BackColor
            End If
            grid.Item(2, i + 1).Value = If((realTimeData.inputStatus And bitMask) <> 0, "1", "0")
            grid.Item(3, i + 1).Value = realTimeData.digitalInputFrequency(i).cal.ToString("F1") & " Hz"
        Next i

    End Sub

End Class
