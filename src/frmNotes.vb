' Edits the ECU notes in a window whose position and state are kept in saveWindow slot 45.
' SetupWindow restores that slot and loads the stored text through SetupFrame, with setupFlag set
' so that loading does not commit anything. Pressing Enter or leaving the text box runs
' processEcuNotes. That method makes the text exactly 64 characters, stores it in
' arrayData.infoString, writes it out only when it changed, and then refreshes the main form's
' notes. If overrideDisposeFlag is set, closing hides the window instead of disposing it.
Option Strict On
Option Explicit On

Public Class frmNotes

    ''' <summary>
    ''' Serves both as the saveWindow index and as the value placed in windowWithFocus, so the
    ''' constructor's 45 must match frmActivated.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True only while SetupWindow runs SetupFrame, so that filling notesText from stored data is
    ''' not written straight back.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim notesText As New MyNotesBox

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        windowNumber = 45

        Me.Controls.Add(notesText)
        notesText.Visible = True
        ' The handler is attached by hand because notesText is created in code rather than by the
        ' designer.
        AddHandler notesText.LostFocus, AddressOf notesTextLostFocus
    End Sub

    Private Sub frmActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 45
    End Sub

    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the open flag; other close reasons keep it set. The
        ' window state is saved in every case.
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True

        ' Saved bounds are applied only in Normal state and before the saved state is restored, so
        ' a window restored from maximized returns to its saved size.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True

        setupFlag = True
        SetupFrame()
        setupFlag = False
    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are stored only in Normal state, so minimized or maximized sizes never overwrite
        ' the saved layout.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmNotes_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        notesText.Width = Me.ClientSize.Width - 20
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()
        notesLabel.Text = "Enter ECU Notes (64 char max)"
        ' The stored value is space padded to 64 characters, so it is trimmed for editing.
        notesText.Text = Trim(arrayData.infoString)

        notesLabel.Font = New System.Drawing.Font("Arial", CSng(fontSize8), Drawing.FontStyle.Regular)
        notesLabel.Location = New System.Drawing.Point(10, 10)

        notesText.Font = New System.Drawing.Font("Arial", CSng(fontSize8), Drawing.FontStyle.Regular)
        notesText.Location = New System.Drawing.Point(10, 30)
        notesText.Width = Me.ClientSize.Width - 20
    End Sub

    Public Sub processEcuNotes()
        Dim tempString, appendString As String

        If setupFlag = False Then
            tempString = ConvertToDisplayableString(Trim(notesText.Text))

            ' For example, "abc" (3 chars) gets 61 spaces to reach 64, an empty box becomes 64
            ' spaces, and a 70 char entry keeps only its first 64.
            If tempString.Length < 64 Then
                appendString = New String(" "c, 64 - tempString.Length)
                tempString &= appendString
            Else
                tempString = Mid(tempString, 1, 64)
            End If

            ' The write happens only when the padded text differs from the stored value, so
            ' repeated Enter or focus changes cause no extra writes.
            If arrayData.infoString <> tempString Then
                arrayData.infoString = tempString
                WriteExtraArray(507, 634)
            End If

            ' The main form's notes display is refreshed on every commit, even when nothing
            ' changed.
            frmMain.SetupEcuNotes()
        End If
    End Sub

    Private Sub notesTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = False Then processEcuNotes()
    End Sub

End Class

Public Class MyNotesBox
    Inherits TextBox

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        Dim s As String = e.KeyChar.ToString()
        'Filter the output
        If e.KeyChar = ChrW(Keys.Enter) Then
            ' Enter is marked handled so the box does not act on it as a new line. The notes are
            ' committed through the frmNotes default instance, and the key is still passed to the
            ' base class.
            e.Handled = True
            ' Process the input here if no further operation is necessary or send it to the base class for further processing by calling MyBase.OnKeyPress(e)
            frmNotes.processEcuNotes()

        End If
        MyBase.OnKeyPress(e)
    End Sub
End Class
