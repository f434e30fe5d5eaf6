' Shows live idle-air-control data and holds the grids, frames and controls for its tables, as
' window number 23 of the saveWindow records. The constructor sets the title, the window number
' and the colours. SetupWindow restores the saved placement, builds the frames while setupFlag is
' raised, then calls moveForm, clearAllGrids and setupDisable in that order. The Load event builds
' the buttons under the same flag. displayIacPosition rewrites column 1 of dataGrid from
' realTimeData each time it is called. Activation and deactivation update the shared
' windowWithFocus, and closing records the window state.
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmIac
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Built by InitializeComponent with one "Interpolate" item (Ctrl+H) and attached as the form's
    ''' own context menu.
    ''' </summary>
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuSmooth As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Set to 23 in the constructor; it indexes saveWindow, and the same 23 is written to
    ''' windowWithFocus on activation.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Starts True and is raised again around SetupFrame and SetupButtons, so it reads True while
    ''' controls are being built.
    ''' </summary>
    Private setupFlag As Boolean = True

    ''' <summary>
    ''' VB arrays take an upper bound, so myText(14) and myLabel(14) hold 15 elements each, indices
    ''' 0 to 14.
    ''' </summary>
    Private myText(14) As MyTextBox
    Private myLabel(14) As Label
    ''' <summary>
    ''' Chooses the format in displayIacPosition: True shows raw counts, and the default False shows
    ''' each position halved to one decimal.
    ''' </summary>
    Private iacPositonIsStepsFlag As Boolean

    Private resetFlag As Boolean
    ''' <summary>
    ''' 6 - 1 is the upper bound, giving six labels and six combos, indices 0 to 5.
    ''' </summary>
    Private sensorLabel(6 - 1) As Label
    Private sensorCombo(6 - 1) As MyComboBox

    Private axisColor, gridColor As Color
    Private myAxisColor, myGridColor As Color

    Private WithEvents iacTab As New TabControl
    Private frame(6) As MyFrameBox
    Private parkGrid As simpleGrid
    Private loadGrid As simpleGrid
    Private tempGrid As simpleGrid
    Private targetRpmgrid As simpleGrid
    Private startPositionGrid As simpleGrid
    Private maxPositionGrid As simpleGrid
    Private minPositionGrid As simpleGrid
    Private ignFrame(1) As MyFrameBox
    Private ignTargetGrid As simpleGrid
    Private ignCompGrid As simpleGrid
    Private ignCompEnable As CheckBox
    Private fuelFrame(1) As MyFrameBox
    Private fuelPositionGrid As simpleGrid
    Private fuelCompGrid As simpleGrid
    Private fuelCompEnable As CheckBox
    Private fuelCompRangeEnable As CheckBox

    ''' <summary>
    ''' Row indices into dataGrid, where column 1 holds the values; rows 0 to 15, and the
    ''' DATA_ROW_ADAPTIVE row is hidden unless adaptive mode is enabled.
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_RPM As Integer = 1
    Private Const DATA_ROW_TARGET_RPM As Integer = 2
    Private Const DATA_ROW_RPM_ERROR As Integer = 3
    Private Const DATA_ROW_POSITION As Integer = 4
    Private Const DATA_ROW_DESIRED_POSITION As Integer = 5
    Private Const DATA_ROW_TEMP As Integer = 6
    Private Const DATA_ROW_LOAD As Integer = 7
    Private Const DATA_ROW_PARK As Integer = 8
    Private Const DATA_ROW_START As Integer = 9
    Private Const DATA_ROW_MIN As Integer = 10
    Private Const DATA_ROW_MAX As Integer = 11
    Private Const DATA_ROW_FUEL_COMP As Integer = 12
    Private Const DATA_ROW_FUEL_BUMP_COMP As Integer = 13
    Private Const DATA_ROW_IGNITION_COMP As Integer = 14
    Private Const DATA_ROW_ADAPTIVE As Integer = 15

    ''' <summary>
    ''' Codes stored in gridWithFocus to name the grid that has focus; the constructor starts it at
    ''' GRID_NONE.
    ''' </summary>
    Private Const GRID_NONE As Integer = 0
    Private Const GRID_PARK As Integer = 1
    Private Const GRID_LOAD As Integer = 2
    Private Const GRID_TEMP As Integer = 3
    Private Const GRID_TARGET_RPM As Integer = 4
    Private Const GRID_START As Integer = 5
    Private Const GRID_IGN_TARGET As Integer = 6
    Private Const GRID_IGN_COMP As Integer = 7
    Private Const GRID_FUEL_POSITION As Integer = 8
    Private Const GRID_FUEL_COMP As Integer = 9
    Private Const GRID_MIN_POSITION As Integer = 10
    Private Const GRID_MAX_POSITION As Integer = 11

    Private gridWithFocus As Byte
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    Private afFrame(2) As MyFrameBox
    Private afButton(5) As Button
    Private afLabel(5) As Label
    Private afText(5) As MyTextBox

    Private disableLabel(1) As Label

    Private adaptiveEnable As CheckBox
    Private adaptiveLabel(4) As Label
    Private adaptiveTextBox(4) As MyTextBox
    Private adaptiveReset As Button
    Private adaptiveLockout As CheckBox

    ' 4 bytes to form 2 lookups
    Private lookupX1 As Byte
    Private lookupX2 As Byte
    Private lookupY1 As Byte
    Private lookupY2 As Byte

    Private loadValue As Single
    Private tempValue As Single

    Private lookupPos1 As Byte
    Private lookupPos2 As Byte
    Private lookupRpm1 As Byte
    Private lookupRpm2 As Byte

    ''' <summary>
    ''' Blue pen two pixels wide; the cursor arrays below hold 13 X and 13 Y values each.
    ''' </summary>
    Private PenB2 As New Pen(Color.Blue, 2)
    Private cursorDotX(12) As Single
    Private cursorDotY(12) As Single
    Private bumpLabel(4) As Label
    Private bumpCheck(4) As CheckBox
    Private bumpText(2) As MyTextBox
    Private bumpCombo(1) As MyComboBox

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the component container
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmIac))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuSmooth = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuSmooth})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(175, 26)
        '
        'menuSmooth
        '
        Me.menuSmooth.Name = "menuSmooth"
        Me.menuSmooth.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.menuSmooth.Size = New System.Drawing.Size(174, 22)
        Me.menuSmooth.Text = "Interpolate"
        '
        'frmIac
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 216)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmIac"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmIac"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Replaces the "frmIac" text set by InitializeComponent, so the call must come first.
        Text = "Idle Air Control"

        windowNumber = 23
        ' Double buffering cuts flicker when the form repaints on each data update.
        DoubleBuffered = True
        gridWithFocus = GRID_NONE

        myGridColor = Color.Aquamarine
        myAxisColor = Color.SkyBlue
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 23
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag; other close reasons leave it True in the saved
        ' record.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        ' The window state is stored as an integer whatever the close reason, and SetupWindow
        ' casts it back.
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so
        ' this instance and its controls stay alive.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True

        ' Position and size apply only in the Normal state; the client area is fixed at 900 by 570
        ' rather than taken from the saved width and height.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Size(Width:=900, Height:=570)
        End If
        ' The saved state is restored after the bounds are set, so a window saved maximised
        ' reopens maximised.
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)

        Me.Visible = True
        ' SetupFrame runs with setupFlag raised, and the flag is cleared before moveForm.
        setupFlag = True

        SetupFrame()
        ' Help key 7000 ties this form to its topic in the main form's help provider.
        frmMain.myHelp.SetHelpString(Me, CStr(7000))

        setupFlag = False
        moveForm()

        clearAllGrids()
        setupDisable()
    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are saved only in the Normal state, so minimised or maximised bounds never
        ' overwrite them; outer Width and Height are stored.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmIac_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' SetupButtons also runs under setupFlag, the same way SetupFrame does in SetupWindow.
        setupFlag = True
        SetupButtons()
        setupFlag = False
    End Sub

    Public Sub displayIacPosition()
        Dim i As Integer
        Dim value As Single
        Dim load As Byte

        ' When the ECU is offline, every value cell is blanked instead.
        If ecuOnline Then
            ' When the IAC is disabled, every row shows "--" and the state row is then overwritten
            ' with "Disabled".
            If realTimeData.iacState = IAC_STATE_DISABLED Then
                For i = 0 To dataGrid.RowCount - 1
                    dataGrid(1, i).Value = "--"
                Next
                dataGrid(1, DATA_ROW_STATE).Value = "Disabled"
            Else
                If Not iacPositonIsStepsFlag Then
                    ' Half-unit display: a raw iacPosition of 75 shows as "37.5".
                    dataGrid(1, DATA_ROW_POSITION).Value = (realTimeData.iacPosition / 2).ToString("F1")
                    dataGrid(1, DATA_ROW_DESIRED_POSITION).Value = (realTimeData.iacDesiredPosition / 2).ToString("F1")
                    dataGrid(1, DATA_ROW_PARK).Value = (realTimeData.iacParkPosition / 2).ToString("F1")
                    dataGrid(1, DATA_ROW_START).Value = (realTimeData.iacStartPosition / 2).ToString("F1")
                    dataGrid(1, DATA_ROW_MIN).Value = (realTimeData.iacMinPosition / 2).ToString("F1")
                    dataGrid(1, DATA_ROW_MAX).Value = (realTimeData.iacMaxPosition / 2).ToString("F1")
                Else
                    ' Step display shows raw values; only the current position is formatted with
                    ' F0.
                    dataGrid(1, DATA_ROW_POSITION).Value = realTimeData.iacPosition.ToString("F0")
                    dataGrid(1, DATA_ROW_DESIRED_POSITION).Value = realTimeData.iacDesiredPosition
                    dataGrid(1, DATA_ROW_PARK).Value = realTimeData.iacParkPosition
                    dataGrid(1, DATA_ROW_START).Value = realTimeData.iacStartPosition
                    dataGrid(1, DATA_ROW_MIN).Value = realTimeData.iacMinPosition
                    dataGrid(1, DATA_ROW_MAX).Value = realTimeData.iacMaxPosition
                End If

                ' The raw ECU temperature is converted and given the unit of the water reading.
                dataGrid(1, DATA_ROW_TEMP).Value = EcuUnitsToTemperature(CShort(realTimeData.iacTemp)).ToString("F0") & realTimeData.water.unit
                load = engineData.iacLoadType
                ' engineData.iacLoadType picks the conversion and unit (TPS percent, MAP pressure
                ' or MAF grams per rev); any other value shows "load error".
                If load = IAC_LOAD_TYPE_TPS Then
                    dataGrid(1, DATA_ROW_LOAD).Value = EcuUnitsToPercent(CShort(realTimeData.iacLoad)).ToString("F1") & realTimeData.tps.unit
                ElseIf load = IAC_LOAD_TYPE_MAP Then
                    dataGrid(1, DATA_ROW_LOAD).Value = EcuUnitsToPressure(CShort(realTimeData.iacLoad)).ToString("F1") & realTimeData.map.unit
                ElseIf load = IAC_LOAD_TYPE_MAF Then
                    dataGrid(1, DATA_ROW_LOAD).Value = EcuUnitsToGramsPerRev(CShort(realTimeData.iacLoad)).ToString("F1") & realTimeData.mafLoad.unit
                Else
                    dataGrid(1, DATA_ROW_LOAD).Value = "load error"
                End If
                dataGrid(1, DATA_ROW_RPM).Value = realTimeData.iacRpm.ToString("F0")

                ' Maps the ECU state code to text; an unmatched code shows "Unknown".
                Select Case realTimeData.iacState
                    Case IAC_STATE_DISABLED
                        dataGrid(1, DATA_ROW_STATE).Value = "Disabled"
                    Case IAC_STATE_RPM_CONTROL
                        dataGrid(1, DATA_ROW_STATE).Value = "RPM Control"
                    Case IAC_STATE_MANUAL
                        dataGrid(1, DATA_ROW_STATE).Value = "Manual"
                    Case IAC_STATE_PARK
                        dataGrid(1, DATA_ROW_STATE).Value = "Park"
                    Case IAC_STATE_START
                        dataGrid(1, DATA_ROW_STATE).Value = "Start"
                    Case IAC_STATE_HOME
                        dataGrid(1, DATA_ROW_STATE).Value = "Home"
                    Case IAC_STATE_RPM_IN_RANGE
                        dataGrid(1, DATA_ROW_STATE).Value = "RPM in Range"
                    Case IAC_STATE_START_DELAY
                        dataGrid(1, DATA_ROW_STATE).Value = "Start Delay"
                    Case IAC_STATE_PARK_TO_CONTROL
                        dataGrid(1, DATA_ROW_STATE).Value = "Park to Control"
                    Case IAC_STATE_START_TO_CONTROL
                        dataGrid(1, DATA_ROW_STATE).Value = "Start to Control"
                    Case IAC_STATE_BUMP
                        dataGrid(1, DATA_ROW_STATE).Value = "Bump"
                    Case Else
                        dataGrid(1, DATA_ROW_STATE).Value = "Unknown"
                End Select
                dataGrid(1, DATA_ROW_TARGET_RPM).Value = realTimeData.iacTargetRpm

                dataGrid(1, DATA_ROW_IGNITION_COMP).Value = realTimeData.iacIgnitionComp.ToString("F1") & myDegChar
                ' Actual minus target, so 850 rpm against an 800 target shows 50 (positive means
                ' above target).
                dataGrid(1, DATA_ROW_RPM_ERROR).Value = realTimeData.iacRpm - realTimeData.iacTargetRpm

                ' The compensations are shown as whole values with a percent sign, for example 5
                ' becomes "5 %".
                dataGrid(1, DATA_ROW_FUEL_COMP).Value = CStr(realTimeData.iacFuelComp) & " %"
                dataGrid(1, DATA_ROW_FUEL_BUMP_COMP).Value = CStr(realTimeData.iacBumpFuelComp) & " %"
                If engineData.iacAdaptiveEnable > 0 Then
                    ' Stepper and star valve types show the adaptive offset as raw counts; other
                    ' types halve it, as the position rows do.
                    If engineData.iacType = IAC_TYPE_STEPPER Or engineData.iacType = IAC_TYPE_STAR Then
                        dataGrid(1, DATA_ROW_ADAPTIVE).Value = realTimeData.iacAdaptiveOffset.ToString("F0")
                    Else
                        dataGrid(1, DATA_ROW_ADAPTIVE).Value = (realTimeData.iacAdaptiveOffset / 2).ToString("F1")
                    End If
                Else
                    dataGrid(1, DATA_ROW_ADAPTIVE).Value = "--"
                End If
            End If
        Else
            For i = 0 To dataGrid.RowCount - 1
                dataGrid(1, i).Value = ""
            Next
        End If
        ' Row visibility is set on every call, online or not, so it follows changes to the
        ' adaptive setting.
        If engineData.iacAdaptiveEnable > 0 Then
            dataGrid.Rows(DATA_ROW_ADAPTIVE).Visible = True
        Else
            dataGrid.Rows(DATA_ROW_ADAPTIVE).Visible = False
        End If

        ' Cursors are updated after the grid values are written.
        updateCursors()
    End Sub
End Class
