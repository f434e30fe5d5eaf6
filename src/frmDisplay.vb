' Shows up to twelve live engine values as name/value cell pairs on one of three configurable
' windows, with optional rows of indicator dots for digital inputs and outputs below the grid. The
' constructor picks the window slot. SetupWindow builds the controls once, then loadData sizes the
' grid from the stored layout code and calls updateValues. updateValues formats each position from
' the shared realTimeData, compFactors and engineData and writes text, colors and tooltips into
' the cells. Per-window settings live in shared arrays indexed by myIndex; context-menu combos and
' menu items change them and rerun loadData and moveGrid, and they can be saved to or read from a
' small binary file. setupFlag keeps the event handlers idle until the controls exist.
Imports System.IO

Public Class frmDisplay
    ''' <summary>
    ''' Holds the name and value cells. It is added to the form in SetupFrame; loadData sets its row
    ''' and column counts and moveGrid sets its size.
    ''' </summary>
    Private grid As New displayGrid
    ''' <summary>
    ''' Slot in saveWindow (72, 73 or 74) chosen by updateForm. It is used to store and restore this
    ''' window's position, size, state and open flag.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Stays True until the first SetupWindow has run SetupFrame. While it is True, the combo, menu
    ''' and resize handlers return early, so events raised while controls are being built neither
    ''' write settings nor lay out a grid that has no rows or columns yet.
    ''' </summary>
    Private setupFlag As Boolean = True
    ''' <summary>
    ''' Window number 0, 1 or 2. It is the column index into the shared per-window settings arrays
    ''' myDisplaySize, myDisplayFont, myDisplayNames and myDisplayIncludeDigital.
    ''' </summary>
    Private myIndex As Integer
    Private displaySizeCombo As ToolStripComboBox
    ''' <summary>
    ''' Point size looked up in displayFontArray from this window's stored font code; loadData uses
    ''' it to create cellFont.
    ''' </summary>
    Private displayFontSize As Byte
    Private displayFontCombo As ToolStripComboBox
    ''' <summary>
    ''' Single font shared by every grid cell. loadData replaces it each time and disposes the
    ''' previous one only after all cells point to the new font.
    ''' </summary>
    Private cellFont As Font
    ''' <summary>
    ''' One display position's label, formatted value, colors and tooltip. updateValues fills it and
    ''' copies it into a name/value cell pair.
    ''' </summary>
    Private Structure valueStruct
        Public name As String
        Public value As String
        Public backColor As Color
        Public foreColor As Color
        Public toolTip As String
    End Structure
    ''' <summary>
    ''' Twelve positions, 0 to 11, one per displayNameCombo entry. Twelve is also the largest number
    ''' of positions any layout code in loadData produces, for example 2 rows of 6.
    ''' </summary>
    Private value(11) As valueStruct
    ''' <summary>
    ''' One combo per position in the context menu. Its Tag holds the position index that the shared
    ''' SelectedIndexChanged handler reads back.
    ''' </summary>
    Private displayNameCombo(11) As ToolStripComboBox
    ''' <summary>
    ''' Labels indexed by display code 0 to 105. The same code is the combo item index, the value
    ''' stored in myDisplayNames and the Select Case key in updateValues, so all three must be kept
    ''' in step when an entry is added.
    ''' </summary>
    Private displayNameArray(105) As String
    ''' <summary>
    ''' Set by loadData from the layout code. numCols counts positions per row; the grid itself gets
    ''' twice as many columns, one for the name and one for the value.
    ''' </summary>
    Private numRows As Integer
    Private numCols As Integer
    Private drawFormFlag As Boolean
    ''' <summary>
    ''' The "Digital Inputs" and "Digital Outputs" captions placed under the grid. drawInputs
    ''' measures their text to size and place the dots.
    ''' </summary>
    Private myLabel(1) As Label
    ' Output indicator states drawn by drawInputs.
    Private Const OUTPUT_OFF As Byte = 0
    Private Const OUTPUT_ON As Byte = 1
    Private Const OUTPUT_DISABLED As Byte = 2
    ''' <summary>
    ''' typeFlag selects window 0, 1 or 2. Double buffering keeps the Paint redraws of the indicator
    ''' dots from flickering.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)
        myIndex = typeFlag
        Me.InitializeComponent()
        Me.DoubleBuffered = True
        drawFormFlag = True
        updateForm()
    End Sub
    ''' <summary>
    ''' Maps myIndex to its saveWindow slot and title. Any other myIndex leaves windowNumber at 0
    ''' and the designer title unchanged.
    ''' </summary>
    Private Sub updateForm()
        Select Case myIndex
            Case 0 ' engine data
                windowNumber = 72
                Me.Text = "Engine Data:  (right click to configure)"
            Case 1 ' display A
                windowNumber = 73
                Me.Text = "Data Display A: (right click to configure)"
            Case 2 ' display B
                windowNumber = 74
                Me.Text = "Data Display B:  (right click to configure)"
        End Select
    End Sub
    ''' <summary>
    ''' Fills the label table, then rebuilds the items of every position combo from it. Codes 17 to
    ''' 19 read as Lambda or AFR depending on lambdaDisplayType, and codes 20 to 27 and 43 to 46
    ''' take the configured channel names from engineData. Callers run it again after changing
    ''' myDisplayNames so that each combo shows the current choice.
    ''' </summary>
    Public Sub createDisplayNameArray()
        Dim index As Integer
        displayNameArray(0) = "Not Used"
        displayNameArray(1) = "RPM"
        displayNameArray(2) = "RPM Rate"
        displayNameArray(3) = "Fuel"
        displayNameArray(4) = "F: Duty"
        displayNameArray(5) = "Ignition"
        displayNameArray(6) = "TPS"
        displayNameArray(7) = "TPS Rate"
        displayNameArray(8) = "MAP"
        displayNameArray(9) = "MAP Rate"
        displayNameArray(13) = "Baro"
        displayNameArray(14) = "Air"
        displayNameArray(15) = "Coolant"
        displayNameArray(16) = "Battery"
        displayNameArray(10) = "MAF"
        displayNameArray(11) = "MAF Load"
        displayNameArray(12) = "MAF Load Rate"
        If engineData.lambdaDisplayType = 0 Then
            displayNameArray(17) = "Lambda #1"
            displayNameArray(18) = "Lambda #2"
            displayNameArray(19) = "Target Lambda"
        Else
            displayNameArray(17) = "AFR #1"
            displayNameArray(18) = "AFR #2"
            displayNameArray(19) = "Target AFR"
        End If
        displayNameArray(20) = engineData.analogChannelName(0).nameString
        displayNameArray(21) = engineData.analogChannelName(1).nameString
        displayNameArray(22) = engineData.analogChannelName(2).nameString
        displayNameArray(23) = engineData.analogChannelName(3).nameString
        displayNameArray(24) = engineData.analogChannelName(4).nameString
        displayNameArray(25) = engineData.analogChannelName(5).nameString
        displayNameArray(26) = engineData.analogChannelName(6).nameString
        displayNameArray(27) = engineData.analogChannelName(7).nameString
        displayNameArray(28) = "Analog #1"
        displayNameArray(29) = "Analog #2"
        displayNameArray(30) = "Analog #3"
        displayNameArray(31) = "Analog #4"
        displayNameArray(32) = "Analog #5"
        displayNameArray(33) = "Analog #6"
        displayNameArray(34) = "Analog #7"
        displayNameArray(35) = "Analog #8"
        displayNameArray(43) = engineData.frequencyChannelName(0).nameString
        displayNameArray(44) = engineData.frequencyChannelName(1).nameString
        displayNameArray(45) = engineData.frequencyChannelName(2).nameString
        displayNameArray(46) = engineData.frequencyChannelName(3).nameString
        displayNameArray(36) = "Frequency #1"
        displayNameArray(37) = "Frequency #2"
        displayNameArray(38) = "Frequency #3"
        displayNameArray(39) = "Frequency #4"
        displayNameArray(40) = "Frequency #5"
        displayNameArray(41) = "Frequency #6"
        displayNameArray(42) = "Frequency #7"
        displayNameArray(47) = "F: Accel"
        displayNameArray(48) = "F: Starting"
        displayNameArray(49) = "F: Air"
        displayNameArray(50) = "F: Coolant"
        displayNameArray(51) = "F: Baro"
        displayNameArray(52) = "F: MAP"
        displayNameArray(53) = "F: User #1"
        displayNameArray(54) = "F: User #2"
        displayNameArray(55) = "F: User #3"
        displayNameArray(56) = "F: User #4"
        displayNameArray(57) = "F: User #5"
        displayNameArray(58) = "F: User #6"
        displayNameArray(59) = "F: User #7"
        displayNameArray(60) = "F: User #8"
        displayNameArray(61) = "F: STF #1"
        displayNameArray(62) = "F: STF #2"
        displayNameArray(63) = "F: LTF"
        displayNameArray(64) = "I: Air"
        displayNameArray(65) = "I: Coolant"
        displayNameArray(66) = "I: Baro"
        displayNameArray(67) = "I: MAP"
        displayNameArray(68) = "I: User #1"
        displayNameArray(69) = "I: User #2"
        displayNameArray(70) = "I: User #3"
        displayNameArray(71) = "I: User #4"
        displayNameArray(72) = "I: User #5"
        displayNameArray(73) = "I: User #6"
        displayNameArray(74) = "I: User #7"
        displayNameArray(75) = "I: User #8"
        displayNameArray(76) = "IAC Rpm"
        displayNameArray(77) = "IAC Position"
        displayNameArray(78) = "PWM #1"
        displayNameArray(79) = "PWM #2"
        displayNameArray(80) = "PWM #3"
        displayNameArray(81) = "PWM #4"
        displayNameArray(82) = "PWM #5"
        displayNameArray(83) = "PWM #6"
        displayNameArray(84) = "PWM #7"
        displayNameArray(85) = "PWM #8"
        displayNameArray(86) = "TC: Driven #1 "
        displayNameArray(87) = "TC: Driven #2 "
        displayNameArray(88) = "TC: Driven"
        displayNameArray(89) = "TC: Non-Driven #1 "
        displayNameArray(90) = "TC: Non-Driven #2 "
        displayNameArray(91) = "TC: Non-Driven"
        displayNameArray(92) = "TC: Desired"
        displayNameArray(93) = "TC: Measured"
        displayNameArray(94) = "TC: Ign Comp"
        displayNameArray(95) = "TC: Ign Cut"
        displayNameArray(96) = "SL: Speed"
        displayNameArray(98) = "I: User #1"
        displayNameArray(99) = "I: User #2"
        displayNameArray(100) = "I: User #3"
        displayNameArray(101) = "I: User #4"
        displayNameArray(102) = "I: User #5"
        displayNameArray(103) = "I: User #6"
        displayNameArray(104) = "I: User #7"
        displayNameArray(105) = "I: User #8"
        displayNameArray(97) = "Ign Cut"

        ' Every combo lists all 106 entries, prefixed with its own position. For example, position
        ' index 2 holding code 8 shows "Position 3: MAP" at item 8. Assigning SelectedIndex raises
        ' SelectedIndexChanged: during setup the handler exits on setupFlag, and afterwards it
        ' writes the same code back and reloads.
        For index = 0 To UBound(displayNameCombo)
            With displayNameCombo(index)
                .Items.Clear()
                For index2 As Integer = 0 To UBound(displayNameArray)
                    .Items.Add("Position " & CStr(index + 1) & ": " & displayNameArray(index2))
                Next index2
                .SelectedIndex = myDisplayNames(index, myIndex)
            End With
        Next index
    End Sub
    ''' <summary>
    ''' Publishes the active window in windowWithFocus using the same numbers as windowNumber.
    ''' Deactivate resets it to 0.
    ''' </summary>
    Private Sub frmActivated(sender As Object, e As System.EventArgs) Handles Me.Activated
        Select Case myIndex
            Case 0 ' engine data
                windowWithFocus = 72
            Case 1 ' display A
                windowWithFocus = 73
            Case 2 ' display B
                windowWithFocus = 74
        End Select
    End Sub
    Private Sub frmDeactivate(sender As Object, e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' Only a user close clears the saved open flag, so a window closed for any other reason stays
    ''' marked open. The window state is saved in every case. When overrideDisposeFlag is set, the
    ''' close is cancelled and the form hidden, which keeps the instance and its built controls for
    ''' the next SetupWindow.
    ''' </summary>
    Private Sub frmFormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Shows the window and refreshes it. Saved bounds are applied only while the state is Normal,
    ''' then the saved state is applied. On the first call the controls are built with layout
    ''' suspended. setupFlag is cleared after SetupFrame, so combo events raised while building are
    ''' ignored, and before loadData, so later resizes lay the grid out.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        If setupFlag = True Then
            Me.SuspendLayout()
            SetupFrame()
            setupFlag = False
            Call loadData()
            Me.ResumeLayout()
        Else
            Call loadData()
        End If
        Me.Visible = True
        ' moveGrid must follow loadData because it divides by the row and column counts that
        ' loadData sets.
        Call moveGrid()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Stores bounds only in the Normal state, so a maximized or minimized size never overwrites
    ''' the restored one. Called at the end of each user move or resize.
    ''' </summary>
    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    ''' <summary>
    ''' Runs once per form instance. It creates the two captions, adds the grid, creates the twelve
    ''' position combos and the size and font combos, and appends them to the context menu in the
    ''' order size, font, then positions 1 to 12.
    ''' </summary>
    Private Sub SetupFrame()
        Dim space As Integer
        Dim index As Integer
        Dim index2 As Integer
        For index = 0 To UBound(myLabel)
            myLabel(index) = New Label
            Me.Controls.Add(myLabel(index))
            With myLabel(index)
                .AutoSize = True
                ' fontSize10 and fontSize8 come from outside this form; the captions' font also
                ' sets the dot diameter in drawInputs.
                .Font = New Font("Arial", fontSize10, FontStyle.Regular)
            End With
        Next index
        myLabel(0).Text = "Digital Inputs"
        myLabel(1).Text = "Digital Outputs"

        Me.Controls.Add(grid)
        With grid
            .Location = New Point(0, 0)
        End With
        For index = 0 To UBound(displayNameCombo)
            displayNameCombo(index) = New ToolStripComboBox
            With displayNameCombo(index)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Tag = index
                .AutoSize = False
                .Width = 200
                AddHandler .SelectedIndexChanged, AddressOf displayNameComboSelectedIndexChanged
            End With
        Next index
        ' Must come after the combos above exist, since it fills their items and selects each
        ' position's stored code.
        Call createDisplayNameArray()
        displaySizeCombo = New ToolStripComboBox
        With displaySizeCombo
            For index = 0 To UBound(displaySizeArray)
                .Items.Add("Display Size: " & displaySizeArray(index))
            Next index
            ' Assigning SelectedIndex raises the size handler here, which returns at once because
            ' setupFlag is still True; the font combo below behaves the same way.
            .SelectedIndex = myDisplaySize(myIndex)
            .AutoSize = False
            .Width = 200
            AddHandler .SelectedIndexChanged, AddressOf displaySizeComboSelectedIndexChanged
        End With
        ' Resolves the stored font code to a point size before the first loadData creates
        ' cellFont.
        displayFontSize = displayFontArray(myDisplayFont(myIndex))
        displayFontCombo = New ToolStripComboBox

        With displayFontCombo

            For index = 0 To UBound(displayFontArray)
                .Items.Add("Font Size: " & displayFontArray(index))
            Next index
            .SelectedIndex = myDisplayFont(myIndex)
            .AutoSize = False
            .Width = 200
            AddHandler .SelectedIndexChanged, AddressOf displayFontComboSelectedIndexChanged
        End With

        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {displaySizeCombo})
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {displayFontCombo})

        For index = 0 To 11
            Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {displayNameCombo(index)})
        Next index
    End Sub
    ''' <summary>
    ''' Reads the position index from the sender's Tag, stores the chosen code for this window and
    ''' reloads so the label and value change. The layout is unchanged, so no moveGrid is needed.
    ''' </summary>
    Private Sub displayNameComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer = CInt(DirectCast(sender, ToolStripComboBox).Tag)
        If setupFlag = True Then Exit Sub
        myDisplayNames(index, myIndex) = displayNameCombo(index).SelectedIndex
        Call loadData()
    End Sub
    Private Sub displayFontComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = True Then Exit Sub
        ' The early exit on an unchanged value matters because menuRead stores the font code first
        ' and then assigns SelectedIndex. The handler sees equal values and skips a second reload.
        If myDisplayFont(myIndex) = displayFontCombo.SelectedIndex Then Exit Sub
        myDisplayFont(myIndex) = displayFontCombo.SelectedIndex
        displayFontSize = displayFontArray(myDisplayFont(myIndex))
        Call loadData()
    End Sub
    ''' <summary>
    ''' A new layout code changes the row and column counts, so moveGrid must run after loadData to
    ''' resize the cells. A font change alone needs only loadData.
    ''' </summary>
    Private Sub displaySizeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = True Then Exit Sub
        If myDisplaySize(myIndex) = displaySizeCombo.SelectedIndex Then Exit Sub
        myDisplaySize(myIndex) = displaySizeCombo.SelectedIndex
        Call loadData()
        Call moveGrid()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Stretches the grid over the client area, reserving 20 px at the bottom for the dot rows when
    ''' they are enabled. Rows and columns get equal shares. For example, a client area of 800 by
    ''' 220 with dots on and layout code 9 (2 rows, 8 grid columns) gives a grid height of 200, rows
    ''' of 100 and columns of 100. RowCount and ColumnCount must already be set by loadData.
    ''' </summary>
    Private Sub moveGrid()
        With grid
            .Location = New Point(0, 0)
            .Width = Me.ClientSize.Width
            If myDisplayIncludeDigital(myIndex) Then
                .Height = Me.ClientSize.Height - 20
            Else
                .Height = Me.ClientSize.Height
            End If
            Dim cellWidth As Single = .Width / .ColumnCount
            Dim cellHeight As Single = .Height / .RowCount
            For row As Integer = 0 To .RowCount - 1
                .Rows(row).Height = cellHeight
            Next row
            For column As Integer = 0 To .ColumnCount - 1
                .Columns(column).Width = cellWidth
            Next column
        End With

        ' The captions sit 2 px under the grid at fixed x positions 10 and 300; drawInputs draws
        ' the dots to the right of each.
        myLabel(0).Location = New Point(10, grid.Bottom + 2)
        myLabel(1).Location = New Point(300, grid.Bottom + 2)

        ' get the cell selected for color copy use
        grid.Item(0, 0).Selected = True
    End Sub
    ''' <summary>
    ''' Works in two passes. First, each of the twelve positions is reset to the data colors, no
    ''' tooltip and "--", then its code picks the formatting. Codes whose sensor or feature is not
    ''' configured leave the "--". The second pass copies the positions that fit into the grid row
    ''' by row: position k goes to row k \ numCols, its name to column 2 * (k Mod numCols) and its
    ''' value to the column after. With a 2 by 4 layout, position 5 lands in row 1, columns 2 and 3.
    ''' Positions beyond the grid are computed but not shown.
    ''' </summary>
    Public Sub updateValues()
        Dim cellValue As Single
        Dim digitalInputs As String
        Dim index As Integer
        Dim rowIndex As Integer
        Dim columnIndex As Integer
        Dim outOfRange As Boolean
        Dim unitString As String
        Dim tcType As Byte
        Dim slType As Byte


        ' systemDistanceType 1 selects km/h for every speed-like value below; any other value
        ' selects mph.
        If engineData.systemDistanceType = 1 Then
            unitString = " km/h"
        Else
            unitString = " mph"
        End If

        For index = 0 To UBound(value)
            value(index).foreColor = foreColorData
            value(index).backColor = backColorData
            value(index).toolTip = ""
            value(index).value = "--"
            ' The code chosen for this position in this window; the same index into
            ' displayNameArray gave the position its label.
            Select Case myDisplayNames(index, myIndex)
                Case 0 ' None
                    value(index).value = ""
                Case 1 ' rpm
                    value(index).value = Format(realTimeData.rpm.cal, "F0")
                Case 2 ' RPM Rate
                    value(index).value = Format(realTimeData.rpmRateOfChange, "F0") & " rpm/sec"
                Case 6 ' TPS
                    If engineData.tpsSensorType > 0 Then
                        ' The And of each status word with the sensor's bit is nonzero when that
                        ' limit flag is set, and the Or of the two converts to True. Either a high
                        ' or a low flag therefore gives warning colors and the "Out of Range"
                        ' tooltip. The sensor cases below repeat this pattern with their own bit.
                        outOfRange = (realTimeData.sensorHighStatus And TPS_BIT) Or (realTimeData.sensorLowStatus And TPS_BIT)
                        If outOfRange Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.tps.cal, realTimeData.tps.format) & realTimeData.tps.unit
                    End If
                Case 7 ' TPS Rate
                    If engineData.tpsSensorType > 0 Then
                        value(index).value = Format(realTimeData.tpsRateOfChange, "F0") & " %/sec"
                    End If
                Case 8 ' MAP
                    If engineData.mapSensorType > 0 Then
                        outOfRange = (realTimeData.sensorHighStatus And MAP_BIT) Or (realTimeData.sensorLowStatus And MAP_BIT)
                        If outOfRange Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.map.cal, realTimeData.map.format) & realTimeData.map.unit
                    End If
                Case 9 ' MAP Rate
                    If engineData.mapSensorType > 0 Then
                        value(index).value = Format(realTimeData.mapRateOfChange, "F0") & realTimeData.map.unit & "/sec"
                    End If
                Case 13 ' Baro
                    If engineData.barometerType > 0 And engineData.barometerChannel > 0 Then
                        outOfRange = (realTimeData.sensorHighStatus And BAROMETER_BIT) Or (realTimeData.sensorLowStatus And BAROMETER_BIT)
                        If outOfRange Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.barometer.cal, realTimeData.barometer.format) & realTimeData.map.unit
                    End If
                Case 14 ' Air
                    If engineData.airTempSensorType > 0 And engineData.airTempSensorChannel > 0 Then
                        outOfRange = (realTimeData.sensorHighStatus And AIR_TEMP_BIT) Or (realTimeData.sensorLowStatus And AIR_TEMP_BIT)
                        If outOfRange Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.air.cal, realTimeData.air.format) & realTimeData.air.unit
                    End If
                Case 15 ' Coolant
                    If engineData.waterTempSensorType > 0 And engineData.waterTempSensorChannel > 0 Then
                        outOfRange = (realTimeData.sensorHighStatus And WATER_TEMP_BIT) Or (realTimeData.sensorLowStatus And WATER_TEMP_BIT)
                        If outOfRange Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.water.cal, realTimeData.water.format) & realTimeData.water.unit
                    End If
                Case 17 ' Lambda1
                    If engineData.lambda1SensorChannel > 0 Then
                        outOfRange = (realTimeData.sensorHighStatus And LAMBDA1_BIT) Or (realTimeData.sensorLowStatus And LAMBDA1_BIT)
                        If outOfRange Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.lambda1.cal, realTimeData.lambda1.format) & realTimeData.lambda1.unit
                    End If
                Case 18 ' Lambda2
                    If engineData.lambda2SensorChannel > 0 Then
                        outOfRange = (realTimeData.sensorHighStatus And LAMBDA2_BIT) Or (realTimeData.sensorLowStatus And LAMBDA2_BIT)
                        If outOfRange Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        value(index).value = Format(realTimeData.lambda2.cal, realTimeData.lambda2.format) & realTimeData.lambda2.unit
                    End If
                Case 19 ' Lambda Control target lambda
                    ' decodeLambdaStatus returns an empty string when there is nothing to report.
                    ' Otherwise the same value is shown with warning colors and the status text as
                    ' tooltip. Both branches format the target with lambda1's format string.
                    digitalInputs = decodeLambdaStatus()
                    If digitalInputs = "" Then
                        value(index).value = Format(realTimeData.lambdaControlDesiredLambda.cal, realTimeData.lambda1.format) & realTimeData.lambdaControlDesiredLambda.unit
                    Else
                        value(index).foreColor = foreColorDataWarning
                        value(index).backColor = backColorDataWarning
                        value(index).value = Format(realTimeData.lambdaControlDesiredLambda.cal, realTimeData.lambda1.format) & realTimeData.lambdaControlDesiredLambda.unit
                        value(index).toolTip = decodeLambdaStatus()
                    End If

                ' Coil status outranks everything: error colors and a status tooltip, with the
                ' value left as "--". With ignition enabled, ignitionDisable gives error colors.
                ' Otherwise each check below that matches overwrites the colors and tooltip of the
                ' earlier ones, so the last match wins. For example, an active soft rev limit
                ' together with ignitionCutPercent 30 ends as a tomato background with "Ignition
                ' Cut: 30 %".
                Case 5 ' Ignition Angle
                    If realTimeData.p2CoilStatus > 0 Then
                        value(index).foreColor = foreColorDataError
                        value(index).backColor = backColorDataError
                        value(index).toolTip = computeIgnitionStatusString()
                    ElseIf engineData.ignitionEnable > 0 Then
                        value(index).value = Format(realTimeData.ignition.cal, realTimeData.ignition.format) & realTimeData.ignition.unit
                        If realTimeData.ignitionDisable > 0 Then
                            value(index).foreColor = foreColorDataError
                            value(index).backColor = backColorDataError
                            value(index).toolTip = computeIgnitionStatusString()
                        Else
                            If realTimeData.primarySoftRevLimitFlag > 0 Or realTimeData.secondarySoftRevLimitFlag > 0 Or realTimeData.boostSoftRevLimitFlag > 0 Then
                                value(index).foreColor = foreColorDataWarning
                                value(index).backColor = backColorDataWarning
                                value(index).toolTip = computeIgnitionStatusString()
                            End If
                            ' Either bit 128 or bit 64 of systemStatus1 produces the same
                            ' charge-angle warning.
                            If (realTimeData.systemStatus1 And 128) Or (realTimeData.systemStatus1 And 64) Then
                                value(index).foreColor = foreColorDataWarning
                                value(index).backColor = backColorDataWarning
                                value(index).toolTip = "Ignition: Charge Angle Clipped"
                            End If
                            If (realTimeData.p2SystemStatus And SYSTEM_STATUS_P2_CHARGE_TIME_CLIP_BIT) = SYSTEM_STATUS_P2_CHARGE_TIME_CLIP_BIT Then
                                value(index).foreColor = foreColorDataWarning
                                value(index).backColor = backColorDataWarning
                                value(index).toolTip = "Ignition: Charge Time Clipped"
                            End If
                            ' A missing sync flag switches to magenta with black text. The
                            ' run-2-sync check below uses the same colors but also requires bit 0
                            ' of p2ConfigStatus3 to be clear.
                            If engineData.syncSensorType = SYNC_SENSOR_PULSE_2_SYNC Then
                                If realTimeData.pulse2SyncFlag = 0 Then
                                    value(index).toolTip = "Ignition: No Pulse-2-Sync"
                                    value(index).backColor = Color.Magenta
                                    value(index).foreColor = Color.Black
                                End If
                            End If
                            If engineData.run2SyncEnable > 0 Then
                                If realTimeData.pulse2SyncFlag = 0 And (realTimeData.p2ConfigStatus3 And 1) = 0 Then
                                    value(index).toolTip = "Ignition: No Run-2-Sync"
                                    value(index).backColor = Color.Magenta
                                    value(index).foreColor = Color.Black
                                End If
                            End If
                            If realTimeData.ignitionCutPercent > 0 Then
                                value(index).foreColor = Color.Black
                                value(index).backColor = Color.Tomato
                                value(index).toolTip = "Ignition Cut: " & realTimeData.ignitionCutPercent.ToString("F0") & " %"
                            End If
                        End If
                        ' Below 10 rpm the number becomes "--" but the chosen colors and tooltip
                        ' stay. A set fireOnToothEdgeFlag replaces even that text with "TDC
                        ' Tooth".
                        If realTimeData.rpm.cal < 10 Then value(index).value = "--"
                        If realTimeData.fireOnToothEdgeFlag > 0 Then value(index).value = "TDC Tooth"
                    Else
                        value(index).value = "Not Enabled"
                    End If
                Case 3
                    If engineData.fuelEnable > 0 Then ' Fuel
                        ' Must run before the next lines, which read the fuelStatusForeColor,
                        ' fuelStatusBackColor, fuelStatusString and fuelStatusDisplayFlag values
                        ' it sets.
                        Call computeFuelStatusString()
                        value(index).foreColor = fuelStatusForeColor
                        value(index).backColor = fuelStatusBackColor
                        value(index).toolTip = fuelStatusString
                        If fuelStatusDisplayFlag = True Then
                            ' want to check during this display status because the status may not have
                            ' completed running yet, even though the timer elapsed.
                            If realTimeData.rpm.cal < 10 Then
                                value(index).value = "--"
                            Else
                                value(index).value = Format(realTimeData.fuel.cal, realTimeData.fuel.format) & realTimeData.fuel.unit
                            End If
                        Else
                            value(index).value = "--"
                        End If
                    Else
                        value(index).value = "Not Enabled"
                    End If
                ' Duty is shown only above 9 rpm, the same threshold as the rpm < 10 tests
                ' elsewhere. At lower rpm, and when fuel is disabled, the value stays "--" rather
                ' than reading "Not Enabled".
                Case 4  ' Duty
                    If engineData.fuelEnable > 0 Then
                        If realTimeData.rpm.cal > 9 Then
                            If (realTimeData.systemStatus1 And SYSTEM_STATUS_FUEL_CLIP_BIT) = SYSTEM_STATUS_FUEL_CLIP_BIT Then
                                value(index).foreColor = foreColorDataWarning
                                value(index).backColor = backColorDataWarning
                                value(index).toolTip = "Duty Cycle: Clipped"
                            End If
                            value(index).value = Format(realTimeData.duty.cal, realTimeData.duty.format) & realTimeData.duty.unit
                        End If
                    Else
                    End If
                Case 10 ' MAF
                    If engineData.mafSensorChannel <> MAF_CHANNEL_NONE Then
                        outOfRange = (realTimeData.sensorHighStatus And MAF_BIT) Or (realTimeData.sensorLowStatus And MAF_BIT)
                        If outOfRange Then
                            value(index).foreColor = foreColorDataWarning
                            value(index).backColor = backColorDataWarning
                            value(index).toolTip = "Out of Range"
                        End If
                        ' MAF and its load values use fixed formats and units instead of the
                        ' format and unit carried on the data item.
                        value(index).value = Format(realTimeData.maf.cal, "F2") & " g/sec"
                    End If
                Case 11
                    If engineData.mafSensorChannel <> MAF_CHANNEL_NONE Then
                        value(index).value = Format(realTimeData.mafLoad.cal, "F2") & " g/rev"
                    End If
                Case 12
                    If engineData.mafSensorChannel <> MAF_CHANNEL_NONE Then
                        value(index).value = Format(realTimeData.mafLoadRate, "F1") & " g/rev/sec"
                    End If
                Case 16 ' Battery
                    value(index).value = Format(realTimeData.battery.cal, realTimeData.battery.format) & realTimeData.battery.unit
                ' Codes 20 to 27 show the user-scaled value of analog inputs 1 to 8 with two
                ' decimals. When userTempEnable is set, codes 24 and 26 switch to user
                ' temperatures 1 and 2 with the air temperature unit. Codes 28 to 35 show the
                ' voltage of the same inputs.
                Case 20 ' analog ' from frmDigital
                    value(index).value = realTimeData.userAnalog(0).userValue.ToString("F2")
                Case 21 ' analog
                    value(index).value = realTimeData.userAnalog(1).userValue.ToString("F2")
                Case 22 ' analog
                    value(index).value = realTimeData.userAnalog(2).userValue.ToString("F2")
                Case 23 ' analog
                    value(index).value = realTimeData.userAnalog(3).userValue.ToString("F2")
                Case 24 ' analog
                    If engineData.userTempEnable > 0 Then
                        value(index).value = realTimeData.user1Temp.cal.ToString("F1") & realTimeData.air.unit
                    Else
                        value(index).value = realTimeData.userAnalog(4).userValue.ToString("F2")
                    End If
                Case 25 ' analog
                    value(index).value = realTimeData.userAnalog(5).userValue.ToString("F2")
                Case 26 ' analog
                    If engineData.userTempEnable > 0 Then
                        value(index).value = realTimeData.user2Temp.cal.ToString("F1") & realTimeData.air.unit
                    Else
                        value(index).value = realTimeData.userAnalog(6).userValue.ToString("F2")
                    End If
                Case 27 ' analog
                    value(index).value = realTimeData.userAnalog(7).userValue.ToString("F2")
                Case 28 ' analog volts
                    value(index).value = realTimeData.userAnalog(0).cal.ToString("F2") & " V"
                Case 29 ' analog volts
                    value(index).value = realTimeData.userAnalog(1).cal.ToString("F2") & " V"
                Case 30 ' analog volts
                    value(index).value = realTimeData.userAnalog(2).cal.ToString("F2") & " V"
                Case 31 ' analog volts
                    value(index).value = realTimeData.userAnalog(3).cal.ToString("F2") & " V"
                Case 32 ' analog volts
                    value(index).value = realTimeData.userAnalog(4).cal.ToString("F2") & " V"
                Case 33 ' analog volts
                    value(index).value = realTimeData.userAnalog(5).cal.ToString("F2") & " V"
                Case 34 ' analog volts
                    value(index).value = realTimeData.userAnalog(6).cal.ToString("F2") & " V"
                Case 35 ' analog volts
                    value(index).value = realTimeData.userAnalog(7).cal.ToString("F2") & " V"
                ' Codes 98 to 105 show each user input's ignition cut percentage; code 97 shows
                ' the overall cut percentage.
                Case 98 ' user analog input ignition cut
                    value(index).value = CStr(realTimeData.userInputIgnitionCutPercent(BELLETO_INPUT_1_INDEX)) & "%"
                Case 99 ' user analog input ignition cut
                    value(index).value = CStr(realTimeData.userInputIgnitionCutPercent(BELLETO_INPUT_2_INDEX)) & "%"
                Case 100 ' user analog input ignition cut
                    value(index).value = CStr(realTimeData.userInputIgnitionCutPercent(BELLETO_INPUT_3_INDEX)) & "%"
                Case 101 ' user analog input ignition cut
                    value(index).value = CStr(realTimeData.userInputIgnitionCutPercent(BELLETO_INPUT_4_INDEX)) & "%"
                Case 102 ' user analog input ignition cut
                    value(index).value = CStr(realTimeData.userInputIgnitionCutPercent(BELLETO_INPUT_5_INDEX)) & "%"
                Case 103 ' user analog input ignition cut
                    value(index).value = CStr(realTimeData.userInputIgnitionCutPercent(BELLETO_INPUT_6_INDEX)) & "%"
                Case 104 ' user analog input ignition cut
                    value(index).value = CStr(realTimeData.userInputIgnitionCutPercent(BELLETO_INPUT_7_INDEX)) & "%"
                Case 105 ' user analog input ignition cut
                    value(index).value = CStr(realTimeData.userInputIgnitionCutPercent(BELLETO_INPUT_8_INDEX)) & "%"
                Case 97 ' ignition cut
                    value(index).value = CStr(realTimeData.ignitionCutPercent) & " %"

                ' Codes 43 to 46 show user-scaled frequency values when that input's bit is set in
                ' frequencyChannelEnable; a nonzero And counts as True. Codes 36 to 42 show the
                ' measured Hz when the input is typed as a frequency input. The order of the Case
                ' clauses does not matter because each code matches exactly one.
                Case 43 ' frequency
                    If engineData.frequencyChannelEnable And BELLETO_INPUT_1_BIT Then
                        value(index).value = realTimeData.digitalInputFrequency(BELLETO_INPUT_1_INDEX).userValue.ToString("F1") ' rpm
                    Else
                        value(index).value = "--" ' rpm
                    End If
                Case 36 ' frequency
                    If engineData.digitalInputType(BELLETO_INPUT_1_INDEX) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(index).value = realTimeData.digitalInputFrequency(BELLETO_INPUT_1_INDEX).cal.ToString("F1") & " Hz"
                    Else
                        value(index).value = "--" ' rpm
                    End If
                Case 44 ' frequency
                    If engineData.frequencyChannelEnable And BELLETO_INPUT_2_BIT Then
                        value(index).value = realTimeData.digitalInputFrequency(BELLETO_INPUT_2_INDEX).userValue.ToString("F1") ' rpm
                    Else
                        value(index).value = "--" ' rpm
                    End If
                Case 37 ' frequency
                    If engineData.digitalInputType(BELLETO_INPUT_2_INDEX) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(index).value = realTimeData.digitalInputFrequency(BELLETO_INPUT_2_INDEX).cal.ToString("F1") & " Hz"
                    Else
                        value(index).value = "--" ' rpm
                    End If
                Case 45 ' frequency
                    If engineData.frequencyChannelEnable And BELLETO_INPUT_3_BIT Then
                        value(index).value = realTimeData.digitalInputFrequency(BELLETO_INPUT_3_INDEX).userValue.ToString("F1") ' rpm
                    Else
                        value(index).value = "--" ' rpm
                    End If
                Case 38 ' frequency
                    If engineData.digitalInputType(BELLETO_INPUT_3_INDEX) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(index).value = realTimeData.digitalInputFrequency(BELLETO_INPUT_3_INDEX).cal.ToString("F1") & " Hz"
                    Else
                        value(index).value = "--" ' rpm
                    End If
                Case 46 ' frequency
                    If engineData.frequencyChannelEnable And BELLETO_INPUT_4_BIT Then
                        value(index).value = realTimeData.digitalInputFrequency(BELLETO_INPUT_4_INDEX).userValue.ToString("F1") ' rpm
                    Else
                        value(index).value = "--" ' rpm
                    End If
                Case 39 ' frequency
                    If engineData.digitalInputType(BELLETO_INPUT_4_INDEX) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(index).value = realTimeData.digitalInputFrequency(BELLETO_INPUT_4_INDEX).cal.ToString("F1") & " Hz"
                    Else
                        value(index).value = "--" ' rpm
                    End If
                Case 40 ' frequency
                    If engineData.digitalInputType(BELLETO_INPUT_5_INDEX) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(index).value = realTimeData.digitalInputFrequency(BELLETO_INPUT_5_INDEX).cal.ToString("F1") & " Hz"
                    Else
                        value(index).value = "--" ' rpm
                    End If
                Case 41 ' frequency
                    If engineData.digitalInputType(BELLETO_INPUT_6_INDEX) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(index).value = realTimeData.digitalInputFrequency(BELLETO_INPUT_6_INDEX).cal.ToString("F1") & " Hz"
                    Else
                        value(index).value = "--" ' rpm
                    End If
                Case 42 ' frequency
                    If engineData.digitalInputType(BELLETO_INPUT_7_INDEX) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(index).value = realTimeData.digitalInputFrequency(BELLETO_INPUT_7_INDEX).cal.ToString("F1") & " Hz"
                    Else
                        value(index).value = "--" ' rpm
                    End If

                ' Compensation factors arrive in tenths. For example, accelFuelComp 125 divided by
                ' 10 gives "12.5 %". The ignition compensations further down use the same scaling
                ' with a degree suffix.
                Case 47 ' accel pump comp
                    value(index).value = (compFactors.accelFuelComp / 10).ToString("F1") & " %"
                Case 48 ' starting comp

                    value(index).value = (compFactors.startingFuelComp / 10).ToString("F1") & " %"
                Case 49 ' air fuel comp

                    ' The air fuel comp shows "--" unless its compensation is enabled. The other
                    ' fuel compensations are shown unconditionally.
                    If engineData.fuelCompAirEnable > 0 Then
                        value(index).value = (compFactors.airTempFuelComp / 10).ToString("F1") & " %"
                    Else
                        value(index).value = "--"
                    End If
                Case 50 ' water coolant comp

                    value(index).value = (compFactors.waterTempFuelComp / 10).ToString("F1") & " %"
                Case 51 ' baro comp

                    value(index).value = (compFactors.barometerFuelComp / 10).ToString("F1") & " %"
                Case 52 ' map comp

                    value(index).value = (compFactors.mapFuelComp / 10).ToString("F1") & " %"
                Case 53 ' user comp

                    value(index).value = (compFactors.userFuelComp(BELLETO_USER_INDEX_0) / 10).ToString("F1") & " %"
                Case 54 ' user comp

                    value(index).value = (compFactors.userFuelComp(BELLETO_USER_INDEX_1) / 10).ToString("F1") & " %"
                Case 55 ' user comp

                    value(index).value = (compFactors.userFuelComp(BELLETO_USER_INDEX_2) / 10).ToString("F1") & " %"
                Case 56 ' user comp

                    value(index).value = (compFactors.userFuelComp(BELLETO_USER_INDEX_3) / 10).ToString("F1") & " %"
                Case 57 ' user comp

                    value(index).value = (compFactors.userFuelComp(BELLETO_USER_INDEX_4) / 10).ToString("F1") & " %"
                Case 58 ' user comp

                    value(index).value = (compFactors.userFuelComp(BELLETO_USER_INDEX_5) / 10).ToString("F1") & " %"
                Case 59 ' user comp

                    value(index).value = (compFactors.userFuelComp(BELLETO_USER_INDEX_6) / 10).ToString("F1") & " %"
                Case 60 ' user comp

                    value(index).value = (compFactors.userFuelComp(BELLETO_USER_INDEX_7) / 10).ToString("F1") & " %"

                ' Each short-term fuel trim is shown only when its lambda sensor channel is
                ' configured.
                Case 61 ' STF 1
                    If engineData.lambda1SensorChannel > 0 Then
                        value(index).value = (compFactors.lambda1Stf / 10).ToString("F1") & " %"
                    Else
                        value(index).value = "--"
                    End If

                Case 62 ' STF 2
                    If engineData.lambda2SensorChannel > 0 Then
                        value(index).value = (compFactors.lambda2Stf / 10).ToString("F1") & " %"
                    Else
                        value(index).value = "--"
                    End If
                Case 63 ' LTF
                    value(index).value = (compFactors.lambdaLtf / 10).ToString("F1") & " %"
                Case 64 ' Air Comp
                    If engineData.ignitionCompAirEnable > 0 Then
                        value(index).value = (compFactors.airTempIgnitionComp / 10).ToString("F1") & myDegChar
                    End If
                Case 65 ' Water Temp Comp
                    If engineData.ignitionCompWaterEnable > 0 Then
                        value(index).value = (compFactors.waterTempIgnitionComp / 10).ToString("F1") & myDegChar
                    End If

                ' A user ignition compensation is shown only when that user slot is enabled and
                ' its type is USER_TYPE_MODIFY_IGNITION; otherwise the position keeps "--".
                Case 68 ' user comp user 1
                    If engineData.user(BELLETO_USER_INDEX_0).type = USER_TYPE_MODIFY_IGNITION And engineData.user(BELLETO_USER_INDEX_0).enable > 0 Then
                        value(index).value = (compFactors.userIgnitionComp(BELLETO_USER_INDEX_0) / 10).ToString("F1") & myDegChar
                    End If
                Case 69 ' user comp user 2
                    If engineData.user(BELLETO_USER_INDEX_1).type = USER_TYPE_MODIFY_IGNITION And engineData.user(BELLETO_USER_INDEX_1).enable > 0 Then
                        value(index).value = (compFactors.userIgnitionComp(BELLETO_USER_INDEX_1) / 10).ToString("F1") & myDegChar
                    End If
                Case 70 ' user comp user 3
                    If engineData.user(BELLETO_USER_INDEX_2).type = USER_TYPE_MODIFY_IGNITION And engineData.user(BELLETO_USER_INDEX_2).enable > 0 Then
                        value(index).value = (compFactors.userIgnitionComp(BELLETO_USER_INDEX_2) / 10).ToString("F1") & myDegChar
                    End If
                Case 71 ' user comp user 4
                    If engineData.user(BELLETO_USER_INDEX_3).type = USER_TYPE_MODIFY_IGNITION And engineData.user(BELLETO_USER_INDEX_3).enable > 0 Then
                        value(index).value = (compFactors.userIgnitionComp(BELLETO_USER_INDEX_3) / 10).ToString("F1") & myDegChar
                    End If
                Case 72 ' user comp user 5
                    If engineData.user(BELLETO_USER_INDEX_4).type = USER_TYPE_MODIFY_IGNITION And engineData.user(BELLETO_USER_INDEX_4).enable > 0 Then
                        value(index).value = (compFactors.userIgnitionComp(BELLETO_USER_INDEX_4) / 10).ToString("F1") & myDegChar
                    End If
                Case 73 ' user comp user 6
                    If engineData.user(BELLETO_USER_INDEX_5).type = USER_TYPE_MODIFY_IGNITION And engineData.user(BELLETO_USER_INDEX_5).enable > 0 Then
                        value(index).value = (compFactors.userIgnitionComp(BELLETO_USER_INDEX_5) / 10).ToString("F1") & myDegChar
                    End If
                Case 74 ' user comp user 7
                    If engineData.user(BELLETO_USER_INDEX_6).type = USER_TYPE_MODIFY_IGNITION And engineData.user(BELLETO_USER_INDEX_6).enable > 0 Then
                        value(index).value = (compFactors.userIgnitionComp(BELLETO_USER_INDEX_6) / 10).ToString("F1") & myDegChar
                    End If
                Case 75 ' user comp user 8
                    If engineData.user(BELLETO_USER_INDEX_7).type = USER_TYPE_MODIFY_IGNITION And engineData.user(BELLETO_USER_INDEX_7).enable > 0 Then
                        value(index).value = (compFactors.userIgnitionComp(BELLETO_USER_INDEX_7) / 10).ToString("F1") & myDegChar
                    End If
                Case 76 ' idle speed
                    If engineData.iacEnable > 0 Then
                        value(index).value = realTimeData.iacRpm.ToString("F0")
                    End If
                Case 77 ' idle position
                    If engineData.iacEnable > 0 Then
                        ' Stepper and star valves show the raw position count. Other valve types
                        ' show half the position as a percentage, so 150 reads "75.0 %".
                        If engineData.iacType = IAC_TYPE_STEPPER Or engineData.iacType = IAC_TYPE_STAR Then
                            value(index).value = realTimeData.iacPosition.ToString("F0")
                        Else
                            value(index).value = (realTimeData.iacPosition / 2).ToString("F1") & " %"
                        End If
                    End If
                Case 78 ' PWM 1
                    If engineData.pwm(BELLETO_PWM_INDEX_0).enable > 0 Then
                        ' EcuUnitsToPwm converts the raw duty to a percentage; the value appears
                        ' only while that PWM output is enabled.
                        value(index).value = EcuUnitsToPwm(realTimeData.pwmDuty(BELLETO_PWM_INDEX_0)).ToString("F1") & " %"
                    End If
                Case 79 ' PWM 2
                    If engineData.pwm(BELLETO_PWM_INDEX_1).enable > 0 Then
                        value(index).value = EcuUnitsToPwm(realTimeData.pwmDuty(BELLETO_PWM_INDEX_1)).ToString("F1") & " %"
                    End If
                Case 80 ' PWM 3
                    If engineData.pwm(BELLETO_PWM_INDEX_2).enable > 0 Then
                        value(index).value = EcuUnitsToPwm(realTimeData.pwmDuty(BELLETO_PWM_INDEX_2)).ToString("F1") & " %"
                    End If
                Case 81 ' PWM 4
                    If engineData.pwm(BELLETO_PWM_INDEX_3).enable > 0 Then
                        value(index).value = EcuUnitsToPwm(realTimeData.pwmDuty(BELLETO_PWM_INDEX_3)).ToString("F1") & " %"
                    End If
                Case 82 ' PWM 5
                    If engineData.pwm(BELLETO_PWM_INDEX_4).enable > 0 Then
                        value(index).value = EcuUnitsToPwm(realTimeData.pwmDuty(BELLETO_PWM_INDEX_4)).ToString("F1") & " %"
                    End If
                Case 83 ' PWM 6
                    If engineData.pwm(BELLETO_PWM_INDEX_5).enable > 0 Then
                        value(index).value = EcuUnitsToPwm(realTimeData.pwmDuty(BELLETO_PWM_INDEX_5)).ToString("F1") & " %"
                    End If
                Case 84 ' PWM 7
                    If engineData.pwm(BELLETO_PWM_INDEX_6).enable > 0 Then
                        value(index).value = EcuUnitsToPwm(realTimeData.pwmDuty(BELLETO_PWM_INDEX_6)).ToString("F1") & " %"
                    End If
                Case 85 ' PWM 8
                    If engineData.pwm(BELLETO_PWM_INDEX_7).enable > 0 Then
                        value(index).value = EcuUnitsToPwm(realTimeData.pwmDuty(BELLETO_PWM_INDEX_7)).ToString("F1") & " %"
                    End If
                ' Wheel speeds are shown only with traction control enabled, in the unit picked at
                ' the top of this method.
                Case 86 ' Driven Wheel Speed 1
                    If engineData.tcEnable > 0 Then
                        value(index).value = realTimeData.tcDrivenWheelSpeed(BELLETO_TC_INDEX_0).ToString("F1") & unitString
                    End If
                Case 87 ' Driven Wheel Speed 2
                    If engineData.tcEnable > 0 Then
                        value(index).value = realTimeData.tcDrivenWheelSpeed(BELLETO_TC_INDEX_1).ToString("F1") & unitString
                    End If
                Case 88 ' Driven Wheel Speed 3
                    If engineData.tcEnable > 0 Then
                        value(index).value = realTimeData.tcDrivenWheelSpeed(BELLETO_TC_INDEX_2).ToString("F1") & unitString
                    End If
                Case 89 ' Non-Driven Wheel Speed 1
                    If engineData.tcEnable > 0 Then
                        value(index).value = realTimeData.tcNonDrivenWheelSpeed(BELLETO_TC_INDEX_0).ToString("F1") & unitString
                    End If
                Case 90 ' Non-Driven Wheel Speed 2
                    If engineData.tcEnable > 0 Then
                        value(index).value = realTimeData.tcNonDrivenWheelSpeed(BELLETO_TC_INDEX_1).ToString("F1") & unitString
                    End If
                Case 91 ' Non-Driven Wheel Speed 3
                    If engineData.tcEnable > 0 Then
                        value(index).value = realTimeData.tcNonDrivenWheelSpeed(BELLETO_TC_INDEX_2).ToString("F1") & unitString
                    End If
                ' The target is stored in tenths. The rate type reads as speed per second and the
                ' slip type as a percentage. Any other tcType leaves "--".
                Case 92 ' Target value
                    If engineData.tcEnable > 0 Then
                        tcType = engineData.tcType
                        If tcType = TC_TYPE_RATE Then
                            value(index).value = (realTimeData.tcDesiredValue / 10).ToString("F1") & unitString & "/sec"
                        ElseIf tcType = TC_TYPE_SLIP Then
                            value(index).value = (realTimeData.tcDesiredValue / 10).ToString("F1") & " %"
                        End If
                    End If
                Case 93 ' measured value
                    If engineData.tcEnable > 0 Then
                        tcType = engineData.tcType
                        If tcType = TC_TYPE_RATE Then
                            value(index).value = realTimeData.tcWheelSpeedRateOfChange.ToString("F1") & unitString & "/sec"
                        ElseIf tcType = TC_TYPE_SLIP Then
                            value(index).value = realTimeData.tcSlipPercent.ToString("F1") & " %"
                        End If
                    End If
                Case 94 ' Ignition Comp
                    If engineData.tcEnable > 0 Then
                        value(index).value = (compFactors.tcIgnitionComp / 10).ToString("F1") & myDegChar
                    End If
                Case 95 ' Retard
                    If engineData.tcEnable > 0 Then
                        value(index).value = realTimeData.tcIgnitionCutPercent.ToString("F1") & " %"
                    End If
                Case 96 ' Speed
                    If engineData.slEnable > 0 Then
                        ' ecuUnitsToSpeed converts the raw speed before it gets the same distance
                        ' unit as the wheel speeds.
                        value(index).value = ecuUnitsToSpeed(realTimeData.slSpeed).ToString("F1") & unitString
                    Else
                        value(index).value = "--"
                    End If

                ' Codes with no matching case above, including any code outside the label table,
                ' display "Unknown".
                Case Else ' no matching display
                    value(index).value = "Unknown"

            End Select
        Next index
        ' index is reused as the position counter for the grid pass, advancing once per name/value
        ' pair.
        index = 0

        For rowIndex = 0 To grid.RowCount - 1
            For columnIndex = 0 To grid.ColumnCount - 1 Step 2

                ' Code 0 has the label "Not Used", so an unused position gets an empty name cell
                ' as well as an empty value.
                If value(index).name = displayNameArray(0) Then
                    grid.Item(columnIndex, rowIndex).Value = ""
                Else
                    grid.Item(columnIndex, rowIndex).Value = value(index).name
                End If
                grid.Item(columnIndex, rowIndex).Style.BackColor = value(index).backColor
                grid.Item(columnIndex, rowIndex).Style.ForeColor = value(index).foreColor
                grid.Item(columnIndex, rowIndex).ToolTipText = value(index).toolTip
                ' don't know why I need to set this for each cell, but that is what works.
                grid.CellBorderStyle = DataGridViewCellBorderStyle.None
                ' The value cell gets the same colors and tooltip as its name cell, so the pair
                ' reads as one item.
                grid.Item(columnIndex + 1, rowIndex).Value = value(index).value
                grid.Item(columnIndex + 1, rowIndex).Style.ForeColor = value(index).foreColor
                grid.Item(columnIndex + 1, rowIndex).Style.BackColor = value(index).backColor
                grid.Item(columnIndex + 1, rowIndex).ToolTipText = value(index).toolTip
                index += 1

            Next columnIndex
        Next rowIndex
        ' set the copy colors
        With grid
            ' Selection colors copy each cell's own colors, so the selected cell (moveGrid selects
            ' cell 0,0) keeps its status coloring instead of the default highlight.
            For rowIndex = 0 To .RowCount - 1
                For columnIndex = 0 To .ColumnCount - 1
                    .Item(columnIndex, rowIndex).Style.SelectionBackColor = .Item(columnIndex, rowIndex).Style.BackColor
                    .Item(columnIndex, rowIndex).Style.SelectionForeColor = .Item(columnIndex, rowIndex).Style.ForeColor
                Next columnIndex
            Next rowIndex
        End With
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Turns the layout code into rows and positions per row, with codes outside 0 to 22 treated as
    ''' 1 by 1. Each layout holds at most 12 positions, so the grid pass in updateValues never reads
    ''' past value(11). It then refreshes labels from the stored codes, applies a new cell font,
    ''' syncs the digital menu check and recomputes values. Cell sizes are not touched; callers that
    ''' change the layout follow with moveGrid.
    ''' </summary>
    Private Sub loadData()
        Dim index As Integer
        Dim rowIndex As Integer
        Dim columnIndex As Integer

        Select Case myDisplaySize(myIndex)
            Case 0
                numRows = 1
                numCols = 1
            Case 1
                numRows = 1
                numCols = 2
            Case 2
                numRows = 1
                numCols = 3
            Case 3
                numRows = 1
                numCols = 4
            Case 4
                numRows = 1
                numCols = 5
            Case 5
                numRows = 1
                numCols = 6
            Case 6
                numRows = 2
                numCols = 1
            Case 7
                numRows = 2
                numCols = 2
            Case 8
                numRows = 2
                numCols = 3
            Case 9
                numRows = 2
                numCols = 4
            Case 10
                numRows = 2
                numCols = 5
            Case 11
                numRows = 2
                numCols = 6
            Case 12
                numRows = 3
                numCols = 1
            Case 13
                numRows = 3
                numCols = 2
            Case 14
                numRows = 3
                numCols = 3
            Case 15
                numRows = 3
                numCols = 4
            Case 16
                numRows = 4
                numCols = 1
            Case 17
                numRows = 4
                numCols = 1
            Case 18
                numRows = 4
                numCols = 3
            Case 19
                numRows = 5
                numCols = 1
            Case 20
                numRows = 5
                numCols = 1
            Case 21
                numRows = 6
                numCols = 1
            Case 22
                numRows = 6
                numCols = 2
            Case Else
                numRows = 1
                numCols = 1
        End Select
        ' Two grid columns per position. For example, code 9 gives 2 rows with 4 positions each: 8
        ' columns, with positions 0 to 7 visible.
        grid.ColumnCount = numCols * 2
        grid.RowCount = numRows
        For index = 0 To UBound(value)
            value(index).name = displayNameArray(myDisplayNames(index, myIndex))
        Next index
        ' The previous font is kept until every cell uses the new one and then disposed. On the
        ' first call there is none.
        Dim oldFont As Font = cellFont
        cellFont = New Font("Arial", displayFontSize, FontStyle.Regular)
        For rowIndex = 0 To grid.RowCount - 1
            For columnIndex = 0 To grid.ColumnCount - 1
                grid.Item(columnIndex, rowIndex).Style.Font = cellFont
            Next columnIndex
        Next rowIndex
        If oldFont IsNot Nothing Then oldFont.Dispose()
        ' Keeps the menu check mark in step with the stored setting, which menuRead and the
        ' default menus can change.
        menuInlcudeDigital.Checked = myDisplayIncludeDigital(myIndex)
        Call updateValues()
    End Sub
    Private Sub frmDisplay_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' this event is also called when form is first opened, but SetupFrame has not yet been called
        ' so, need to check for setupFlag.
        If setupFlag = True Then Exit Sub
        ' After setup, every size change relays the cells and rewrites the values, then repaints
        ' so the dots follow the labels.
        Call moveGrid()
        Call updateValues()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Bounds are saved once when the drag ends rather than on every intermediate Resize.
    ''' </summary>
    Private Sub frm_ResizeEnd(sender As Object, e As System.EventArgs) Handles Me.ResizeEnd
        Call SaveFormPosition()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Paints one circle per digital input and output to the right of the two captions, and only
    ''' when this window's digital row is enabled. The dot diameter is the caption height divided by
    ''' 1.4 and the dot is centered on the caption; a height of 14 gives a dot of 10 set 2 px down.
    ''' Dots start 10 px after the caption text and step dotSize + 6 to the right.
    ''' </summary>
    Private Sub drawInputs(ByVal e As Graphics)
        Dim pin As Byte
        Dim dotTop As Single
        Dim dotSize As Single
        Dim rectf As SizeF
        Dim redBrush As Brush = Brushes.Yellow
        Dim redError As Brush = Brushes.Red
        Dim greenBrush As Brush = Brushes.LimeGreen
        Dim blackPen As Pen = Pens.Black
        Dim grayBrush As Brush = Brushes.Gray
        Dim penWidth As Integer
        Dim index As Integer
        Dim position As Integer
        Dim outFlag As Byte
        Dim x As Single
        Dim y As Single
        If myDisplayIncludeDigital(myIndex) = False Then
            Exit Sub
        End If
        rectf = e.MeasureString(myLabel(0).Text, myLabel(0).Font)
        dotSize = rectf.Height / 1.4
        dotTop = myLabel(0).Top + (rectf.Height - dotSize) / 2
        position = 0
        ' An input typed as frequency lights green when its measured frequency is above 0. Any
        ' other input lights green when bit 2^index is set in inputStatus. Unlit inputs are gray.
        For index = 0 To UBound(engineData.digitalInputType)
            pin = 2 ^ index
            x = myLabel(0).Left + rectf.Width + 10 + (dotSize + 6) * position
            If engineData.digitalInputType(index) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                If realTimeData.digitalInputFrequency(index).cal > 0 Then
                    e.FillEllipse(greenBrush, x, dotTop, dotSize, dotSize)
                    e.DrawEllipse(blackPen, x, dotTop, dotSize, dotSize)
                Else
                    e.FillEllipse(grayBrush, x, dotTop, dotSize, dotSize)
                    e.DrawEllipse(blackPen, x, dotTop, dotSize, dotSize)
                End If
            Else
                If (pin And realTimeData.inputStatus) Then
                    e.FillEllipse(greenBrush, x, dotTop, dotSize, dotSize)
                    e.DrawEllipse(blackPen, x, dotTop, dotSize, dotSize)
                Else
                    e.FillEllipse(grayBrush, x, dotTop, dotSize, dotSize)
                    e.DrawEllipse(blackPen, x, dotTop, dotSize, dotSize)
                End If
            End If
            position += 1
            ' One extra step after the fourth input splits the dots into groups of four.
            If index = 3 Then
                position += 1
            End If
        Next index

        ' hack or intentional.  low byte only is shared with tooth logger.
        ' but the tooth logger ignores outputs.  Therefore sending the same data can
        ' cause the tooth logger to lock up.  The TL looks for data in the form of
        ' 01-bitmasks-checksum.  If the second byte is 01 then it looks for 5 more data,
        ' and if it gets them with a good checksum, it locks up.  So, by definition
        ' here we will never send an even pin number for digital outputs.  Putting a 'I'
        ' instead which is odd so TL works.

        rectf = e.MeasureString(myLabel(1).Text, myLabel(1).Font)
        dotSize = rectf.Height / 1.4
        dotTop = myLabel(1).Top + (rectf.Height - dotSize) / 2
        position = 0
        ' Outputs 0 to 7 use bit 2^index of the first enable and status bytes. An output whose
        ' enable bit is clear is marked OUTPUT_DISABLED and drawn yellow.
        For index = 0 To UBound(engineData.digitalOutputType)
            x = myLabel(1).Left + rectf.Width + 10 + (dotSize + 6) * position
            If index < 8 Then
                pin = 2 ^ index
                If (realTimeData.digitalOutputEnable1 And pin) Then
                    ' VB evaluates And before Or, and CInt(True) is -1, so the output counts as on
                    ' when its status bit is set or its pwmDuty is above 0. For example, a clear
                    ' status bit with duty 40 gives -1, which is on.
                    If realTimeData.output1Status And pin Or CInt(realTimeData.pwmDuty(index) > 0) Then
                        outFlag = OUTPUT_ON
                    Else
                        outFlag = OUTPUT_OFF
                    End If
                    ' An idle PWM output also shows on whenever IAC is enabled and its position is
                    ' above 0, regardless of the status bit.
                    If engineData.digitalOutputType(index) = DIGITAL_OUTPUT_TYPE_IDLE_PWM Then
                        If realTimeData.iacPosition > 0 And engineData.iacEnable > 0 Then
                            outFlag = OUTPUT_ON
                        End If
                    End If
                Else
                    outFlag = OUTPUT_DISABLED
                End If
            Else
                ' Outputs 8 and 9 use bits 32 and 16 of the second enable and status bytes, per
                ' the note above.
                If index = 8 Then
                    pin = 32 ' 'I'
                End If
                If index = 9 Then
                    pin = 16 ' 'I'
                End If

                If (realTimeData.digitalOutputEnable2 And pin) Then
                    If realTimeData.output2Status And pin Then
                        outFlag = OUTPUT_ON
                    Else
                        outFlag = OUTPUT_OFF
                    End If
                Else
                    outFlag = OUTPUT_DISABLED
                End If
            End If
            ' While the ECU is offline every output is drawn gray, whatever the received flags
            ' say.
            If ecuOnline = False Then outFlag = OUTPUT_OFF
            Select Case outFlag
                Case OUTPUT_ON
                    e.FillEllipse(greenBrush, x, dotTop, dotSize, dotSize)
                    e.DrawEllipse(blackPen, x, dotTop, dotSize, dotSize)
                Case OUTPUT_OFF
                    e.FillEllipse(grayBrush, x, dotTop, dotSize, dotSize)
                    e.DrawEllipse(blackPen, x, dotTop, dotSize, dotSize)
                Case OUTPUT_DISABLED ' actually error in this case
                    e.FillEllipse(redBrush, x, dotTop, dotSize, dotSize)
                    e.DrawEllipse(blackPen, x, dotTop, dotSize, dotSize)
                Case Else
                    Debug.Print("Unknown Case drawInputs")
            End Select

            ' Extra steps after the fourth and eighth outputs group the dots as 4, 4, then the
            ' rest.
            position += 1
            If index = 3 Then
                position += 1
            End If
            If index = 7 Then
                position += 1
            End If
        Next index
    End Sub
    ''' <summary>
    ''' The dots are drawn only here, so each Refresh after new values or a layout change is what
    ''' updates them.
    ''' </summary>
    Private Sub frmDisplay_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Call drawInputs(e.Graphics)
    End Sub
    ''' <summary>
    ''' The handler flips the check mark itself. During setup only the mark changes. Afterwards the
    ''' setting is stored, moveGrid gives or reclaims the 20 px strip, and Refresh redraws or
    ''' removes the dots.
    ''' </summary>
    Private Sub menuInlcudeDigital_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuInlcudeDigital.Click
        menuInlcudeDigital.Checked = Not menuInlcudeDigital.Checked
        If setupFlag = True Then Exit Sub
        myDisplayIncludeDigital(myIndex) = menuInlcudeDigital.Checked
        Call moveGrid()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Loads a preset layout. The ignition-only variant uses code 9 (2 by 4, positions 0 to 7);
    ''' otherwise code 10 (2 by 5, positions 0 to 9). Positions outside the chosen layout keep their
    ''' codes but are not shown.
    ''' </summary>
    Private Sub menuDefault1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDefault1.Click
        myDisplayIncludeDigital(myIndex) = True
        If ignitionOnlyFlag Then
            myDisplaySize(myIndex) = 9
            myDisplayNames(0, myIndex) = 1 ' RPM
            myDisplayNames(1, myIndex) = 6 ' tps
            myDisplayNames(2, myIndex) = 14 ' air
            myDisplayNames(3, myIndex) = 16 ' batt
            myDisplayNames(4, myIndex) = 5 ' timing
            myDisplayNames(5, myIndex) = 8 ' MAP
            myDisplayNames(6, myIndex) = 15 ' clt

            myDisplayNames(7, myIndex) = 13 ' baro
        Else
            myDisplaySize(myIndex) = 10
            myDisplayNames(0, myIndex) = 1 ' RPM
            myDisplayNames(1, myIndex) = 3 ' fuel
            myDisplayNames(2, myIndex) = 6 ' tps
            myDisplayNames(3, myIndex) = 14 ' air
            myDisplayNames(4, myIndex) = 16 ' batt
            myDisplayNames(5, myIndex) = 5 ' timing
            myDisplayNames(6, myIndex) = 4 ' duty
            myDisplayNames(7, myIndex) = 8 ' MAP
            myDisplayNames(8, myIndex) = 15 ' clt

            myDisplayNames(9, myIndex) = 13 ' baro
        End If
        ' loadData and moveGrid show the new layout. createDisplayNameArray then moves each combo
        ' to its new code, which fires the name handler again with the same codes.
        Call loadData()
        Call moveGrid()
        Call createDisplayNameArray()
    End Sub
    ''' <summary>
    ''' Fills all twelve positions for layout code 11, which is 2 rows of 6 positions.
    ''' </summary>
    Private Sub menuDefault2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDefault2.Click


        myDisplaySize(myIndex) = 11
        myDisplayIncludeDigital(myIndex) = True
        myDisplayNames(0, myIndex) = 1 ' RPM
        myDisplayNames(1, myIndex) = 3 ' fuel
        myDisplayNames(2, myIndex) = 6 ' tps
        myDisplayNames(3, myIndex) = 17 ' lambda1
        myDisplayNames(4, myIndex) = 61 ' stf-1
        myDisplayNames(5, myIndex) = 19 ' target lambda
        myDisplayNames(6, myIndex) = 5 ' timing
        myDisplayNames(7, myIndex) = 15 ' water
        myDisplayNames(8, myIndex) = 8 ' MAP
        myDisplayNames(9, myIndex) = 18 ' lambda2
        myDisplayNames(10, myIndex) = 62 ' stf-2
        myDisplayNames(11, myIndex) = 63 ' ltf

        Call loadData()
        Call moveGrid()
        Call createDisplayNameArray()
    End Sub
    ''' <summary>
    ''' Writes this window's settings to a user-chosen file and remembers its folder for the next
    ''' dialog.
    ''' </summary>
    Private Sub menuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSave.Click

        Dim saveFile As New SaveFileDialog
        With saveFile
            .InitialDirectory = directoryForPeDisp
            .Filter = "peDisp Files (*.peDisp)|*.peDisp|All Files (*.*)|*.*"
            .AddExtension = True
            If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                If FileExists(.FileName) Then
                    ' An existing file is deleted first because FileInfo.OpenWrite does not
                    ' truncate; a shorter write would otherwise leave stale bytes at the end.
                    File.Delete(.FileName)
                End If

                Dim filePath As String = .FileName
                Dim fileInfo As FileInfo = New FileInfo(filePath)
                directoryForPeDisp = Path.GetDirectoryName(filePath)
                ' Layout: size code, font code, include-digital flag, then one code per position
                ' along the first dimension of myDisplayNames. menuRead reads each field back as
                ' one byte or a Boolean in this same order.
                Using writer As BinaryWriter = New BinaryWriter(fileInfo.OpenWrite())
                    ' save things here
                    writer.Write(myDisplaySize(myIndex))
                    writer.Write(myDisplayFont(myIndex))
                    writer.Write(myDisplayIncludeDigital(myIndex))
                    For index As Integer = 0 To UBound(myDisplayNames)
                        writer.Write(myDisplayNames(index, myIndex))
                    Next index
                    writer.Close()
                End Using
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reads a file written by menuSave into this window's settings and rebuilds the display.
    ''' </summary>
    Private Sub menuRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuRead.Click

        Dim openFile As New OpenFileDialog()
        With openFile
            .InitialDirectory = directoryForPeDisp
            .Filter = "peDisp Files (*.peDisp)|*.peDisp|All Files (*.*)|*.*"
        End With
        Try
            If openFile.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                Dim filePath As String = openFile.FileName
                Dim fileInfo As FileInfo = New FileInfo(filePath)

                directoryForPeDisp = Path.GetDirectoryName(filePath)
                Using reader As BinaryReader = New BinaryReader(fileInfo.OpenRead())

                    ' read things here
                    Dim sizeCode As Byte = reader.ReadByte()
                    ' Each code is checked against its table's bounds; a code that is too large is
                    ' skipped and the current setting kept.
                    If sizeCode <= UBound(displaySizeArray) Then myDisplaySize(myIndex) = sizeCode
                    Dim fontCode As Byte = reader.ReadByte()
                    If fontCode <= UBound(displayFontArray) Then myDisplayFont(myIndex) = fontCode
                    myDisplayIncludeDigital(myIndex) = reader.ReadBoolean()
                    For index As Integer = 0 To UBound(myDisplayNames)
                        ' Each position has its own Try, so reading past the end of a shorter file
                        ' stops only that read and leaves the remaining positions at their
                        ' previous codes.
                        Try
                            Dim code As Byte = reader.ReadByte()
                            If code <= UBound(displayNameArray) Then myDisplayNames(index, myIndex) = code
                        Catch
                        End Try
                    Next index
                    reader.Close()
                End Using
            End If

            ' This runs even when the dialog is cancelled, rebuilding from the current settings.
            ' The font combo is assigned after myDisplayFont, so its handler sees no change and
            ' exits.
            displayFontSize = displayFontArray(myDisplayFont(myIndex))
            displayFontCombo.SelectedIndex = myDisplayFont(myIndex)

            ' in case the read file had different length fields 
            ' (the default parameters will remain, and they will be over written by the file info
            Call loadData()
            Call moveGrid()
            Call createDisplayNameArray()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub
End Class
