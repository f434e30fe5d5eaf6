Option Strict On
Option Explicit On

Partial Public Class frmPwm

    Inherits System.Windows.Forms.Form

    Private windowNumber As Integer     '   this is the window# for this window's data
    Private setupFlag As Boolean        '   indicates whether this program has been run or not
    Private myIndex As Integer          '   this is passed by the calling page...not to be confused with the parent's "windowNumber"
    Private frame(2) As MyFrameBox           '   array of frames...should only use 2 - the grid and the PWM type combos
    Private typeCombo(1) As MyComboBox
    Private pwmEnable As System.Windows.Forms.CheckBox
    Private selectedRowMax, selectedRowMin As Integer              '   define a range of selected cells in the grid...used to identify cells for filling & interpolating
    Private selectedColMax, selectedColMin As Integer
    Private gridWithFocus As Byte                   '   this tags which of the grids has focus
    ''' <summary>
    ''' Values stored in gridWithFocus, a Byte.
    ''' </summary>
    Private Const NO_GRID As Integer = 0
    Private Const MAIN_GRID As Integer = 1
    Private Const X_GRID As Integer = 2
    Private Const Y_GRID As Integer = 3
    Private Const FF_PWM_GRID As Integer = 4
    Private Const FF_REF_GRID As Integer = 5
    ''' <summary>
    ''' Byte indexes, so the table is limited to 256 rows and columns.
    ''' </summary>
    Private lookupX1, lookupX2, lookupY1, lookupY2 As Byte           '   the four nearest cells surrounding the 3dlook cross-hairs
    Private xValue, yValue As Single                '   this is the xAxis and Y axis value calculated from the RPM and MAP sensors
    Private cursorDotX, cursorDotY As Single        '   this calculates how far the cursor from the cell center
    Private PenB2 As New System.Drawing.Pen(System.Drawing.Color.Blue, 2)             '   a thicker pen defn for drawing grid lines
    Private afFrame As MyFrameBox
    Private afButton(2) As System.Windows.Forms.Button
    Private afLabel(2) As System.Windows.Forms.Label
    Private afText(2) As MyTextBox
    Private dataGrid As simpleGrid        '   this is the grid used to display current frequency & duty cycle
    ''' <summary>
    ''' Row indexes of dataGrid, one row per live value.
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_YAXIS As Integer = 1
    Private Const DATA_ROW_XAXIS As Integer = 2
    Private Const DATA_ROW_PWM As Integer = 3
    Private Const DATA_ROW_FREQ As Integer = 4
    Private Const DATA_ROW_DESIRED As Integer = 5
    Private Const DATA_ROW_MEASURED As Integer = 6
    Private Const DATA_ROW_ERROR As Integer = 7
    Private Const DATA_ROW_FEED_FORWARD As Integer = 8

    Private ctrlFrame As MyFrameBox
    Private ctrlEnable As System.Windows.Forms.CheckBox
    Private ctrlType As MyComboBox
    Private ctrlTypelabel As System.Windows.Forms.Label
    ''' <summary>
    ''' These are indexes into ctrlText and ctrlTextLabel (0..5), not limits or values.
    ''' </summary>
    Private Const CTRL_TEXT_MIN As Integer = 1
    Private Const CTRL_TEXT_MAX As Integer = 0
    Private Const CTRL_TEXT_GAIN_P As Integer = 2
    Private Const CTRL_TEXT_GAIN_I As Integer = 3
    Private Const CTRL_TEXT_GAIN_D As Integer = 4
    Private Const CTRL_TEXT_DEADBAND As Integer = 5
    Private ctrlText(5) As MyTextBox
    Private ctrlTextLabel(5) As System.Windows.Forms.Label
    ''' <summary>
    ''' These are indexes into ctrlCombo and ctrlComboLabel.
    ''' </summary>
    Private Const CTRL_COMBO_DIR As Integer = 0
    Private Const CTRL_COMBO_FILTER As Integer = 1
    Private ctrlComboLabel(1) As System.Windows.Forms.Label
    Private ctrlCombo(1) As MyComboBox
    Private WithEvents pwmTabControl As New System.Windows.Forms.TabControl
    Private basicTab, advancedTab, closedLoopTab As TabPage
    Private infoText As TextBox
    Private advancedInfo As Label
    Private advancedLabel(1) As System.Windows.Forms.Label
    Private advancedChannel(1) As MyComboBox
    Private advancedCondition(1) As MyComboBox
    Private advancedText(1) As MyTextBox
    Private advancedDisableLabel As System.Windows.Forms.Label
    Private advancedDisableText As MyTextBox
    Private gridColor As System.Drawing.Color
    Private axisColor As System.Drawing.Color
    Private myGridColor As System.Drawing.Color
    Private myAxisColor As System.Drawing.Color
    Private ffFrame As MyFrameBox
    Private myGrid(1) As MyOtherDataGridView
    Private myFrame(1) As MyFrameBox
    Private afFrame1 As MyFrameBox
    Private afButton1(2) As System.Windows.Forms.Button
    Private afLabel1(2) As System.Windows.Forms.Label
    Private afText1(2) As MyTextBox
    Private writeDefaultsFlag As Boolean       '   this is used to control the default grid comboBox

    Public Sub New(ByVal typeFlag As Byte)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        writeDefaultsFlag = False

        myIndex = typeFlag

        '   Add any initialization after the InitializeComponent() call.
        updateForm()
        ' This is set after updateForm, so the first SetupWindow builds the controls instead of
        ' just refreshing them.
        setupFlag = True            '   set flag to run the setup() on the next show  

        frmMain.myHelp.SetHelpString(Me, CStr(10000))

        Me.DoubleBuffered = True

        Return
    End Sub
    '   this section describes the forms title and correlates the window number with the index used for reading/writing data to the ECU
    Public Sub updateForm()
        ' This maps myIndex 0..7 to window numbers 37..44 (windowNumber = 37 + myIndex). For any
        ' other index windowNumber stays 0, so saveWindow(0) is what gets read and written.
        Select Case myIndex
            Case 0
                windowNumber = 37   '   0 refers to opening #1 on the monitor
                Me.Text = "Digital Output #1 (" & Trim(engineData.digitalOutputName(0).nameString) & ") - PWM Table "
            Case 1
                windowNumber = 38   '   explained in above case statement
                Me.Text = "Digital Output #2 (" & Trim(engineData.digitalOutputName(1).nameString) & ") - PWM Table "
            Case 2
                windowNumber = 39   '   explained in above case statement
                Me.Text = "Digital Output #3 (" & Trim(engineData.digitalOutputName(2).nameString) & ") - PWM Table "
            Case 3
                windowNumber = 40   '   explained in above case statement
                Me.Text = "Digital Output #4 (" & Trim(engineData.digitalOutputName(3).nameString) & ") - PWM Table "
            Case 4
                windowNumber = 41   '   explained in above case statement
                Me.Text = "Digital Output #5 (" & Trim(engineData.digitalOutputName(4).nameString) & ") - PWM Table "
            Case 5
                windowNumber = 42   '   explained in above case statement
                Me.Text = "Digital Output #6 (" & Trim(engineData.digitalOutputName(5).nameString) & ") - PWM Table "
            Case 6
                windowNumber = 43   '   explained in above case statement
                Me.Text = "Digital Output #7 (" & Trim(engineData.digitalOutputName(6).nameString) & ") - PWM Table "
            Case 7
                windowNumber = 44   '   explained in above case statement
                Me.Text = "Digital Output #8 (" & Trim(engineData.digitalOutputName(7).nameString) & ") - PWM Table "
            Case Else
                Debug.Print("----- Unknown PWM grid -----")
                Me.Text = "Unknow PWM Grid"
        End Select
    End Sub
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' This must use the same 37..44 mapping as updateForm, or focus tracking and the saved
        ' window data will refer to different outputs.
        Select Case myIndex
            Case 0
                windowWithFocus = 37
            Case 1
                windowWithFocus = 38
            Case 2
                windowWithFocus = 39
            Case 3
                windowWithFocus = 40
            Case 4
                windowWithFocus = 41
            Case 5
                windowWithFocus = 42
            Case 6
                windowWithFocus = 43
            Case 7
                windowWithFocus = 44
            Case Else
                MsgBox("unknown Case")
        End Select
        ' Activating the window clears any grid focus, so no grid is treated as active until one
        ' is clicked again.
        gridWithFocus = NO_GRID

        '       if the window is displayed iteratively refresh the mesh surface
        If frm3dGraph.Visible = True Then
            frm3dGraph.reDrawSurface()
        End If

    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' 0 means no PWM window has focus.
        windowWithFocus = 0
    End Sub
    '
    '   this section handles the saving of the data in the Form_unload statement.
    '
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the open flag. Any other close reason leaves it True,
        ' while the window state below is saved whatever the reason.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden. The
        ' instance and its built controls survive, so the next SetupWindow takes the Else branch
        ' below and only refreshes text and colours.
        If overrideDisposeFlag = True Then          '   normally try not to dispose
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    '
    '   this is an installation routine for the forms control
    '
    Public Sub SetupWindow()
        Dim clSz As Point

        saveWindow(windowNumber).open = True        '    indicates that the window has now been opened

        ' Position is restored only while the form is still Normal, before the saved state is
        ' applied. The client size is always forced to 1000 x 410; the saved width and height are
        ' not used here.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = CInt(saveWindow(windowNumber).top)
            Me.Left = CInt(saveWindow(windowNumber).left)
            clSz.X = 1000
            clSz.Y = 410
            Me.ClientSize = CType(clSz, Size)
        End If

        ' The saved state is applied after the bounds, so a maximized or minimized window keeps
        ' the restored bounds as its normal bounds.
        Me.WindowState = CType(saveWindow(windowNumber).windowState, System.Windows.Forms.FormWindowState)
        Me.Visible = True                        '   display the Window

        ' The first show builds every control through SetupFrame and clears setupFlag. Later shows
        ' reuse those controls and just recolour them by the current enable state.
        If setupFlag = True Then
            Me.SuspendLayout()
            SetupFrame()
            setupFlag = False
            UpdateText()
            Me.ResumeLayout()
        Else
            UpdateText()
            setupEnables()
        End If
        Me.Visible = True

        ' The title is rebuilt on every show, so output names edited since construction appear.
        updateForm()
        updateNames()

    End Sub
    Public Sub SaveFormPosition()
        ' Bounds are saved only in the Normal state, so a minimized or maximized window never
        ' overwrites the restorable position.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top                '   if form just re-sized then save the new Size & position
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()                    '   make sure the display is refreshed
    End Sub

    Private Sub setupEnables()
        Dim i7, j7, i1, j1 As Integer
        Dim i9, j9 As Integer
        If engineData.pwm(myIndex).enable > 0 Then
            gridColor = Color.Aquamarine
            axisColor = Color.SkyBlue
        Else
            gridColor = DISABLE_COLOR
            axisColor = DISABLE_COLOR
        End If
        i9 = grid.ColumnCount - 1
        For i7 = 0 To i9
            For j7 = 0 To grid.RowCount - 1
                grid.Item(i7, j7).Style.BackColor = gridColor
            Next j7
        Next i7

        i1 = xGrid.ColumnCount - 1
        For j1 = 0 To i1
            For i7 = 0 To xGrid.RowCount - 1
                xGrid.Item(j1, i7).Style.BackColor = axisColor
            Next i7
        Next j1

        j9 = yGrid.ColumnCount - 1
        For i1 = 0 To j9
            For j1 = 0 To yGrid.RowCount - 1
                yGrid.Item(i1, j1).Style.BackColor = axisColor
            Next j1
        Next i1

        ' The closed-loop grids are only shown live when the output and closed-loop control are
        ' both enabled (values above 0).
        If (engineData.pwm(myIndex).enable > 0) And (engineData.pwm(myIndex).closedLoopFlag > 0) Then
            myGridColor = Color.Aquamarine
            myAxisColor = Color.SkyBlue
        Else
            myGridColor = DISABLE_COLOR
            myAxisColor = DISABLE_COLOR
        End If
        ' myGrid(1) is walked with myGrid(0)'s column and row counts, so it must be at least as
        ' large as myGrid(0).
        i9 = myGrid(0).ColumnCount - 1
        For i7 = 0 To i9
            For j7 = 0 To myGrid(0).RowCount - 1
                myGrid(0).Item(i7, j7).Style.BackColor = myGridColor
                myGrid(1).Item(i7, j7).Style.BackColor = myAxisColor
            Next j7
        Next i7
    End Sub
End Class
