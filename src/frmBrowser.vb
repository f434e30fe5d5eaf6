Public Class frmBrowser
    '******************************************************************************
    'Memory Variables

    Private windowNumber As Integer 'index to Page position array

    Private setupFlag As Boolean    'true during load form initialization

    Private myIndex As Byte 'help=1, wiring=2

    Private rtbBackColor As Color
    Private rtbForeColor As Color
    Private rtbSelectBackColor As Color
    Private rtbSelectForeColor As Color

    '******************************************************************************
    'change of focus program

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' These focus codes match the windowNumber values set in New.
        Select Case myIndex
            Case 1
                windowWithFocus = 31
            Case 2
                windowWithFocus = 51
        End Select

    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    '******************************************************************************
    'form close processing

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'this routine written for a non modal form that is not closed by the user but hidden instead

        Dim stateFlag As Boolean

        'setup for auto close processing

        stateFlag = e.CloseReason = CloseReason.UserClosing

        'if user close, note change in sub window status

        If stateFlag Then saveWindow(windowNumber).open = False

        'save minimize or expand state

        saveWindow(windowNumber).windowState = Me.WindowState

        'cancel close if screen indicates that time not yet ready for close

        If overrideDisposeFlag Then

            ' While overrideDisposeFlag is set, the close is cancelled and the form is only
            ' hidden, so the same instance can be shown again by SetupWindow. The open flag and
            ' window state are already saved above.
            e.Cancel = True
            Me.Visible = False

        End If

    End Sub

    '******************************************************************************
    'form setup process

    Public Sub SetupWindow(ByVal fileName As String, ByVal searchStr As String)
        'Prepare a new page for display of code

        'note that sub window is now open

        saveWindow(windowNumber).open = True

        'Move Window to the saved screen position and setup scroll bars and other information

        If Me.WindowState = FormWindowState.Normal Then

            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height

        End If

        ' The saved state is applied after the bounds. Bounds are only copied while the form is
        ' Normal, so a saved minimized or maximized state never replaces the stored restore
        ' position.
        Me.WindowState = saveWindow(windowNumber).windowState

        Me.Visible = True

        'Setup Frame/Colors

        setupFlag = True

        ' setupFrame must run first because it places rtb, and MoveForm sizes rtb from that
        ' position.
        setupFrame()

        MoveForm()

        loadFile(fileName, searchStr)
        setupFlag = False

    End Sub

    '******************************************************************************
    'save window position when screen text is changed

    Public Sub SaveFormPosition()
        ' Bounds are recorded only in the Normal state, so minimized or maximized sizes never
        ' overwrite the saved position.
        If Me.WindowState = FormWindowState.Normal Then

            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height

        End If

    End Sub

    '******************************************************************************
    'initialize form

    Public Sub New(ByVal typeFlag As Byte)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'set up for pointer
        myIndex = typeFlag

        ' Any other typeFlag leaves windowNumber at 0.
        Select Case myIndex
            Case 1
                windowNumber = 31
                Me.Text = "EcuV3 Help"
            Case 2
                windowNumber = 51
                Me.Text = "EcuV3 Wiring Diagram"

        End Select

    End Sub

    '******************************************************************************
    'handle size change for screens available

    Private Sub frmBrowser_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        MoveForm()

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        SaveFormPosition()
        Me.Refresh()

    End Sub

    '******************************************************************************
    'Move form display elements

    Private Sub MoveForm()

        ' The box sits at x=30 and directly below the toolstrip. A 760x482 client area gives
        ' 730x457.
        rtb.Width = Me.ClientSize.Width - 30
        rtb.Height = Me.ClientSize.Height - ToolStrip1.Height
    End Sub

    '******************************************************************************
    'load file

    Public Sub loadFile(ByVal fileName As String, ByVal searchStr As String)

        Dim ndx As Integer

        'call text load routine

        Try
            ' If loading fails, a message is shown and the search still runs against whatever text
            ' the box already holds.
            rtb.LoadFile(fileName)

        Catch ex As Exception

            frmMain.myMsgBox("Can't load Help File!" & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Ok)

        End Try


        'position rtb at top of screen

        rtb.SelectionLength = 0
        rtb.SelectionStart = 0

        'find a string to select for display

        ndx = rtb.Find(searchStr, RichTextBoxFinds.MatchCase)
        ' Find selects the match, so the length is cleared to leave only the caret at the match
        ' start for ScrollToCaret.
        rtb.SelectionLength = 0

        'if string not found, display at top of document

        If ndx <> -1 Then rtb.ScrollToCaret()

        ' This replaces the title set in New with the search string, for example "(Ignition)".
        Me.Text = "(" & searchStr & ")"

    End Sub

    '******************************************************************************
    'Zoom push buttons
    Private Sub zoomMinusButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles zoomMinusButton.Click
        'zoom out to see more of the page

        rtb.ZoomFactor = rtb.ZoomFactor / 1.1

        ' Each click divides by 1.1, so 100% shows 91%, then 83%.
        ZoomTextBox.Text = (rtb.ZoomFactor * 100).ToString("F0") & "%"

    End Sub

    Private Sub zoomPlusButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles zoomPlusButton.Click
        'zoom in to see the page larger

        rtb.ZoomFactor = rtb.ZoomFactor * 1.1

        ZoomTextBox.Text = (rtb.ZoomFactor * 100).ToString("F0") & "%"

    End Sub


    Private Sub setupFrame()
        'put text window in location
        rtb.Location = New System.Drawing.Point(30, ToolStrip1.Bottom)

        'setup for tool tips
        zoomMinusButton.Text = "Click to decrease magnification of the entire page"
        zoomPlusButton.Text = "Click to increase magnification of the entire page"

        'set window colors

        rtbBackColor = Color.White
        rtbForeColor = Color.Black
        rtbSelectBackColor = SystemColors.Highlight
        rtbSelectForeColor = Color.White

        BackColor = rtbBackColor
        ForeColor = rtbForeColor
        rtb.BackColor = rtbBackColor
        rtb.ForeColor = rtbForeColor
        rtb.SelectionColor = rtbSelectForeColor
        rtb.SelectionBackColor = rtbSelectBackColor

        ZoomTextBox.Text = "100%"
        rtb.ZoomFactor = 1

        FindTextBox.Text = "Find"
        rtb.ReadOnly = True

    End Sub

    '******************************************************************************
    'zoom textbox

    Private Sub ZoomTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ZoomTextBox.KeyDown

        If e.KeyCode = Keys.Enter Then
            ' This suppresses the Enter key so the textbox does not receive it as input.
            e.SuppressKeyPress = True
            processZoomTextBox()
        End If

    End Sub

    Private Sub processZoomTextBox()
        'setup for new zoom value

        Dim newZoomValue As Single

        'error processing

        If Not setupFlag Then

            'convert from percent to number. If error, return to same ratio value
            Try
                Dim zoomStr As String = ZoomTextBox.Text
                zoomStr = Replace(zoomStr, "%", " ")
                ' The percent sign becomes a space before conversion, so "150%" gives 150 and a
                ' zoom factor of 1.5. Text that cannot be converted keeps the current factor.
                newZoomValue = CSng(zoomStr)
                rtb.ZoomFactor = newZoomValue / 100
            Catch
                newZoomValue = rtb.ZoomFactor * 100
            End Try

        End If

        rtb.ZoomFactor = newZoomValue / 100
        ZoomTextBox.Text = (rtb.ZoomFactor * 100).ToString("F0") & "%"

    End Sub

    '******************************************************************************
    'Find textbox

    Private Sub FindTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FindTextBox.KeyDown

        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            processFindText(FindTextBox.Text)
        End If

    End Sub

    Private Sub processFindText(ByVal textToFind As String)
        'find matching text and highlight it in forground

        Dim lines() As String
        Dim pos As Integer

        'Find. If it fails, try again from beginning

        lines = rtb.Lines

        ' The previous match is returned to normal colors before the selection moves.
        rtb.SelectionColor = rtbForeColor
        rtb.SelectionBackColor = rtbBackColor

        ' The search starts after the current selection, so pressing Enter again steps to the next
        ' match.
        pos = rtb.Find(textToFind, rtb.SelectionStart + rtb.SelectionLength, RichTextBoxFinds.None)

        If pos = -1 Then

            ' It wraps to the top only once, and only when the search did not already start at 0,
            ' so a missing string cannot loop.
            If rtb.SelectionStart <> 0 Then
                rtb.SelectionStart = 0
                rtb.SelectionLength = 0
                pos = rtb.Find(textToFind, rtb.SelectionStart + rtb.SelectionLength, RichTextBoxFinds.None)
            End If
        End If

        If pos <> -1 Then rtb.ScrollToCaret()

        rtb.SelectionColor = rtbSelectForeColor
        rtb.SelectionBackColor = rtbSelectBackColor
    End Sub

End Class
