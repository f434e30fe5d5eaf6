''' <summary>
''' Builds and lays out a knock-control window: a two-column status grid on the left with an Enable
''' checkbox above it, and a tabbed area holding sensor channel, gain and frequency selectors plus a
''' grid of cylinder checkboxes for each of two sensors. On Load, SetupButtons creates every control
''' and loadData fills the grid labels and combo lists. SetupWindow later restores the saved
''' position and state from the shared saveWindow entry and runs the layout. While setupFlag is
''' raised, layout and checkbox handlers do nothing. Ticking a cylinder checkbox rebuilds a bit mask
''' of chosen cylinders for each sensor.
''' </summary>
Public Class frmKnock

    ''' <summary>
    ''' Index into the shared saveWindow array; New sets it to 85, the same value frmActivated
    ''' writes to windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True while controls are being built or reconfigured; moveForm, EnableCheckedChanged and
    ''' cylinderCheckBox_checkChanged skip their work while it is set.
    ''' </summary>
    Private setupFlag As Boolean = True

    Public enableCheck As CheckBox

    Private dataGrid As simpleGrid

    Private WithEvents knockTab As New TabControl
    Private sensorTab As TabPage
    Private setupTab As TabPage
    Private okValueTab As TabPage


    ''' <summary>
    ''' Row numbers of dataGrid; loadData writes its column 0 captions with the same numbering, for
    ''' example row 3 is "RPM" and row 6 is "Control".
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_KNOCK_VALUE_CH_1 As Integer = 1
    Private Const DATA_KNOCK_VALUE_CH_2 As Integer = 2
    Private Const DATA_ROW_X_VALUE As Integer = 3
    Private Const DATA_ROW_Y_VALUE As Integer = 4
    Private Const DATA_OK_VALUE As Integer = 5
    Private Const DATA_CONTROL_VALUE As Integer = 6
    Private Const DATA_TABLE_VALUE_CH_1 As Integer = 7
    Private Const DATA_TABLE_VALUE_CH_2 As Integer = 8

    Private gridWithFocus As Byte
    Private Const GRID_NONE As Integer = 0

    ''' <summary>
    ''' Labels and combo boxes pair by index: moveForm places combo i at the height of label i, so
    ''' both arrays must keep the same bounds.
    ''' </summary>
    Private sensorLabel(5) As Label
    Private sensorCombo(5) As MyComboBox

    Private cylinderText As Label

    Private cylinderLabel(7) As Label
    ''' <summary>
    ''' First index is the cylinder (0 to 7, shown as #1 to #8), second is the sensor (0 or 1),
    ''' giving 16 checkboxes.
    ''' </summary>
    Private cylinderCheckBox(7, 1) As CheckBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Text = "Knock Control"
        windowNumber = 85
        DoubleBuffered = True     ' Reduce flickering!
        gridWithFocus = GRID_NONE

    End Sub

    ''' <summary>
    ''' Marks this form as the focused window while active; frmDeactivate resets windowWithFocus to
    ''' 0.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 85
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub


    ''' <summary>
    ''' Only a user close marks the window as closed in saveWindow, while the window state is saved
    ''' on every close. When overrideDisposeFlag is set, the close is cancelled and the form is
    ''' hidden, so the same instance and its controls can be shown again.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = WindowState
        If overrideDisposeFlag Then
            e.Cancel = True
            Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Restores saved top and left only in the Normal state, matching SaveFormPosition, which also
    ''' saves only then. setupFlag is cleared before moveForm because moveForm does nothing while it
    ''' is set.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            ClientSize = New Point(900, 450)
        End If

        WindowState = saveWindow(windowNumber).windowState
        Visible = True
        setupFlag = True
        setupFrame()

        With frmMain.myHelp
            ' Registers help string 7000 for this form with the main form's help provider.
            .SetHelpString(Me, 7000)
        End With

        setupFlag = False
        moveForm()
        clearAllGrids()

    End Sub

    Private Sub clearAllGrids()
    End Sub

    Private Sub setupFrame()
    End Sub

    ''' <summary>
    ''' Bounds are skipped when minimized or maximized, so the restore position is not overwritten
    ''' by those sizes.
    ''' </summary>
    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    ''' <summary>
    ''' The moveForm call at the end of SetupButtons returns without positioning anything because
    ''' setupFlag is still True here; controls are placed when SetupWindow calls moveForm after
    ''' clearing the flag.
    ''' </summary>
    Private Sub frmIac_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        SetupButtons()
        setupFlag = False
    End Sub

    ''' <summary>
    ''' Creates every control exactly once, in this order: grid, Enable checkbox, tab control and
    ''' pages, sensor labels and combos, cylinder checkboxes and labels. It then fills the controls
    ''' through loadData.
    ''' </summary>
    Private Sub SetupButtons()
        Dim i As Integer
        Dim j As Integer
        Dim row_y As Integer
        Dim col_x As Integer

        dataGrid = New simpleGrid
        Controls.Add(dataGrid)

        With dataGrid
            .RowCount = 11
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' Disabled so the grid is display-only and cannot take edits or selection.
            .Enabled = False

            row_y = 0
            ' Each row adds its height plus 1 pixel for the gridline, so 11 rows of 24 give row_y
            ' = 275.
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                row_y = row_y + .Rows(i).Height + 1
            Next

            '--------------------------------------------------
            ' Compute with of each column.
            '--------------------------------------------------
            .Columns(0).Width = 170
            .Columns(1).Width = 80

            col_x = 0
            ' Columns add the same 1 pixel each: 171 + 81 gives col_x = 252, so the grid is sized
            ' to 252 x 275 and shows all cells without scrollbars.
            For i = 0 To .ColumnCount - 1
                col_x = col_x + .Columns(i).Width + 1
            Next

            .ClearSelection()

            .Size = New Point(col_x, row_y)
            '--------------------------------------------------
            ' Make up the contents of the grid
            '--------------------------------------------------
            For c As Integer = 0 To .ColumnCount - 1
                For r As Integer = 0 To .RowCount - 1
                    .Item(c, r).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' "F0" shows numeric cell values with no decimal places; text captions are
                    ' unaffected.
                    .Item(c, r).Style.Format = "F0"
                    .Item(c, r).Style.BackColor = Color.Blue
                    .Item(c, r).Style.ForeColor = Color.White
                    .Item(c, r).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    ' Selection colours copy the normal colours so a selected cell looks the same
                    ' as any other cell.
                    .Item(c, r).Style.SelectionBackColor = .Item(c, r).Style.BackColor
                    .Item(c, r).Style.SelectionForeColor = .Item(c, r).Style.ForeColor
                Next
            Next
        End With
        '--------------------------------------------------
        ' checkbox to continuously send values and update
        ' values on screen.
        '--------------------------------------------------
        enableCheck = New CheckBox
        Controls.Add(enableCheck)

        With enableCheck
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf EnableCheckedChanged
        End With

        '-----------------------------------------------------
        ' TAB control holding the actual knockling data.
        '-----------------------------------------------------
        knockTab = New TabControl
        Controls.Add(knockTab)

        With knockTab
            .Appearance = TabAppearance.Normal
            ' With OwnerDrawFixed, tab headers are painted by knockTab_DrawItem, and Fixed sizing
            ' makes each header 100 x 20.
            .DrawMode = Windows.Forms.TabDrawMode.OwnerDrawFixed
            .SizeMode = TabSizeMode.Fixed
            .ItemSize = New Size(100, 20)
        End With

        sensorTab = New TabPage
        knockTab.Controls.Add(sensorTab)

        sensorTab.Text = "Sensor Setup"

        setupTab = New TabPage
        knockTab.Controls.Add(setupTab)
        setupTab.Text = "Setup"

        '-----------------------------------------------------
        ' Create labels
        '-----------------------------------------------------
        For i = 0 To UBound(sensorLabel)
            Dim aLabel As Label
            sensorLabel(i) = New Label
            sensorTab.Controls.Add(sensorLabel(i))
            aLabel = sensorLabel(i)
            With aLabel
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .AutoSize = True
            End With
        Next

        sensorLabel(0).Text = "Sensor Channel #1"
        sensorLabel(1).Text = "Sensor Channel #2"
        sensorLabel(2).Text = "Control Channel #1"
        sensorLabel(3).Text = "Control Channel #2"
        sensorLabel(4).Text = "Knock Gain"
        sensorLabel(5).Text = "Knock Frequency (Hz)"

        '-----------------------------------------------------------
        ' Create combo boxes for selecting the Analog Channels
        ' to sample.
        '-----------------------------------------------------------
        For i = 0 To UBound(sensorCombo)
            Dim aCombo As MyComboBox
            sensorCombo(i) = New MyComboBox
            sensorTab.Controls.Add(sensorCombo(i))

            aCombo = sensorCombo(i)
            With aCombo
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Width = 120
            End With
        Next

        '--------------------------------------------------------------
        ' Create checkboxes to select cylinder for each sensor.
        '--------------------------------------------------------------
        For i = 0 To UBound(cylinderCheckBox, 1)
            ' Fills the 8 x 2 array; the outer loop walks cylinders and the inner loop walks the
            ' two sensors.
            For j = 0 To UBound(cylinderCheckBox, 2)
                cylinderCheckBox(i, j) = New CheckBox
                sensorTab.Controls.Add(cylinderCheckBox(i, j))

                With cylinderCheckBox(i, j)
                    .Text = ""
                    .AutoSize = True
                    ' All 16 checkboxes share one handler, which recomputes both sensor masks
                    ' whatever box changed.
                    AddHandler .CheckedChanged, AddressOf cylinderCheckBox_checkChanged
                End With
            Next
        Next

        '------------------------------------------------------------
        ' Create labels to identify cylinder position.
        '------------------------------------------------------------
        For i = 0 To UBound(cylinderLabel)
            cylinderLabel(i) = New Label
            Dim aLabel As Label
            sensorTab.Controls.Add(cylinderLabel(i))
            aLabel = cylinderLabel(i)
            With aLabel
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                ' Captions run "#1" to "#8", one above each cylinder column.
                .Text = "#" & (i + 1)
            End With
        Next

        '------------------------------------------------------------
        cylinderText = New Label
        sensorTab.Controls.Add(cylinderText)

        With cylinderText
            .AutoSize = True
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Text = "Select the cylinder pairing for each sensor."
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        '---------------------------------------------------

        loadData()
        moveForm()
        clearAllGrids()
    End Sub

    ''' <summary>
    ''' Each combo list is cleared before filling, so calling this again does not duplicate entries.
    ''' Setting SelectedIndex to 0 requires each source array to hold at least one item.
    ''' </summary>
    Private Sub loadData()
        dataGrid(0, 0).Value = "State"
        dataGrid(0, 3).Value = "RPM"
        dataGrid(0, 4).Value = "Load"
        dataGrid(0, 1).Value = "Knock Level Channel #1"
        dataGrid(0, 2).Value = "Knock Level Channel #2"
        dataGrid(0, 5).Value = "OK Level"
        dataGrid(0, 7).Value = "Stored Control #1"
        dataGrid(0, 8).Value = "Stored Control #2"
        dataGrid(0, 6).Value = "Control"

        sensorCombo(0).Items.Clear()
        sensorCombo(1).Items.Clear()

        ' Both analog-channel combos, 0 and 1, get the same list; combos 2 and 3 below share the
        ' digital list.
        For i As Integer = 0 To UBound(knockAnalogChannelArray)
            sensorCombo(0).Items.Add(knockAnalogChannelArray(i))
            sensorCombo(1).Items.Add(knockAnalogChannelArray(i))
        Next

        sensorCombo(0).SelectedIndex = 0
        sensorCombo(1).SelectedIndex = 0

        '------------------------------------------------------
        sensorCombo(2).Items.Clear()
        sensorCombo(3).Items.Clear()

        For i As Integer = 0 To UBound(knockDigitalChannelArray)
            sensorCombo(2).Items.Add(knockDigitalChannelArray(i))
            sensorCombo(3).Items.Add(knockDigitalChannelArray(i))
        Next

        sensorCombo(2).SelectedIndex = 0
        sensorCombo(3).SelectedIndex = 0

        '------------------------------------------------------
        sensorCombo(4).Items.Clear()

        For i As Integer = 0 To UBound(knockGainArray)
            sensorCombo(4).Items.Add(knockGainArray(i))
        Next

        sensorCombo(4).SelectedIndex = 0

        '------------------------------------------------------
        sensorCombo(5).Items.Clear()

        For i As Integer = 0 To UBound(knockFreqArray)
            sensorCombo(5).Items.Add(knockFreqArray(i))
        Next

        sensorCombo(5).SelectedIndex = 0

    End Sub

    Public Sub updateDisplay()

    End Sub

    ''' <summary>
    ''' Lays out controls relative to one another. Sensor label 0 sits at (20, 80), and each
    ''' following label sits 20 pixels below the previous label's bottom. Combos start at x = 150,
    ''' raised by LabelToTextBoxOffset so their text lines up with the label.
    ''' </summary>
    Private Sub moveForm()
        If Not setupFlag Then
            Dim f As Single = 30

            enableCheck.Location = New Point(10, 15)
            dataGrid.Location = New Point(10, enableCheck.Bottom + 10)
            knockTab.Location = New Point(dataGrid.Right + 10, 10)
            ' The tab control takes the remaining client width and full height, less 10-pixel
            ' margins.
            knockTab.Width = ClientSize.Width - knockTab.Left - 10
            knockTab.Height = ClientSize.Height - 20

            sensorLabel(0).Location = New Point(20, 80)

            For i As Integer = 1 To UBound(sensorLabel)
                sensorLabel(i).Location = New Point(sensorLabel(i - 1).Left, sensorLabel(i - 1).Bottom + 20)
            Next

            For i As Integer = 0 To UBound(sensorCombo)
                sensorCombo(i).Location = New Point(150, sensorLabel(i).Top - LabelToTextBoxOffset)

            Next
            '-------------------------------------------------------------------------
            '-------------------------------------------------------------------------
            For i As Integer = 0 To UBound(cylinderCheckBox, 1)
                ' A combo's right edge is 150 + 120 = 270, so cylinder i sits at x = 280 + 40·i;
                ' for example, cylinder #4 (i = 3) is at x = 400. Rows align with sensor labels 0
                ' and 1.
                cylinderCheckBox(i, 0).Location = New Point(sensorCombo(0).Right + 10 + (i * 40), sensorLabel(0).Top)
                cylinderCheckBox(i, 1).Location = New Point(sensorCombo(0).Right + 10 + (i * 40), sensorLabel(1).Top)
                ' Tag records which sensor (0 or 1) the checkbox belongs to.
                cylinderCheckBox(i, 0).Tag = 0
                cylinderCheckBox(i, 1).Tag = 1
            Next

            ' Cylinder labels sit one label height plus 10 pixels above the sensor 1 row of
            ' checkboxes.
            f = cylinderLabel(0).Height + 10

            For i As Integer = 0 To UBound(cylinderLabel)
                cylinderLabel(i).Location = New Point(cylinderCheckBox(i, 0).Left, CInt(cylinderCheckBox(i, 0).Top - f))
            Next

            cylinderText.Location = New Point(cylinderLabel(0).Left, cylinderLabel(0).Top - 20)
        End If

    End Sub


    Private Sub EnableCheckedChanged(ByVal sender As Object, _
    ByVal e As System.EventArgs)

        If Not setupFlag Then
            If enableCheck.Checked Then
            Else
            End If
        End If

    End Sub

    ''' <summary>
    ''' Changes made while setupFlag is set are ignored, so the masks are computed only from user
    ''' changes after setup.
    ''' </summary>
    Private Sub cylinderCheckBox_checkChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then
        Else
            computeCylinderMapping()
        End If
    End Sub

    ''' <summary>
    ''' For each sensor, bit j is set when cylinder j + 1 is ticked. For example, ticking #1 and #4
    ''' for sensor 1 gives 1 + 8 = 9. 2 ^ j yields a Double that is converted back to Byte, and
    ''' eight cylinders fit because the maximum is 255. The result goes only to the debug output.
    ''' </summary>
    Private Sub computeCylinderMapping()
        Dim bitMapped As Byte

        For i As Integer = 0 To 1
            bitMapped = 0
            For j As Integer = 0 To UBound(cylinderCheckBox, 1)
                If cylinderCheckBox(j, i).Checked Then
                    bitMapped = bitMapped + (2 ^ j)
                End If
            Next

            If i = 0 Then
                Debug.Print("#1 " & bitMapped)
            Else
                Debug.Print("#2 " & bitMapped)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Paints each tab header with its text centred horizontally and vertically, bold for the
    ''' selected tab and regular otherwise. The Font and StringFormat created here are disposed
    ''' after drawing.
    ''' </summary>
    Private Sub knockTab_DrawItem(ByVal sender As Object, _
                                ByVal e As System.Windows.Forms.DrawItemEventArgs) _
                                Handles knockTab.DrawItem
        Dim tabC As TabControl
        Dim font As Font
        Dim tBounds As Rectangle
        Dim sf As New StringFormat

        tabC = CType(sender, TabControl)

        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center

        Dim tabName As String = tabC.TabPages(e.Index).Text
        ' Text is drawn inside a copy of the item's bounds, so the centring uses the full 100 x 20
        ' header area.
        tBounds = New Rectangle(e.Bounds.Left, e.Bounds.Top, _
                    e.Bounds.Width, e.Bounds.Height)

        If e.State = DrawItemState.Selected Then

            font = New Font(tabC.Font, FontStyle.Bold)

            e.Graphics.DrawString(tabName, font, Brushes.Black, tBounds, sf)
        Else
            font = New Font(tabC.Font, FontStyle.Regular)
            e.Graphics.DrawString(tabName, font, Brushes.Black, tBounds, sf)
        End If
        font.Dispose()
        sf.Dispose()
    End Sub

End Class
