<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTriggerDiagnostics
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTriggerDiagnostics))
        Me.Grid = New System.Windows.Forms.DataGridView()
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.RightPanel = New System.Windows.Forms.Panel()
        Me.LeftPanel = New System.Windows.Forms.Panel()
        Me.FillPanel = New System.Windows.Forms.Panel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.menuData = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGet = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAutoTrigger = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAutoTriggerError = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSaveData = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuReadData = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuExtract = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZeroRpmRate = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZeroRpmRate1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZeroRpmRate2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZeroRpmRate3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuValidRpmRate = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuValidRpmRate1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuValidRpmRate2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuValidRpmRate3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCapturePW = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDisplay = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuRedraw = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZoomIn = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZoomOut = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHideInjectors = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHideCoils = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuMoveA = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuMoveB = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuGetQuick = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuGet1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuRedraw1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZoomIn1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZoomOut1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHideInjectors1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHideCoils1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAutoTriggerSync = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Grid
        '
        Me.Grid.AllowUserToAddRows = False
        Me.Grid.AllowUserToDeleteRows = False
        Me.Grid.AllowUserToResizeColumns = False
        Me.Grid.AllowUserToResizeRows = False
        Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid.ColumnHeadersVisible = False
        Me.Grid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.Grid.Location = New System.Drawing.Point(110, 194)
        Me.Grid.MultiSelect = False
        Me.Grid.Name = "Grid"
        Me.Grid.ReadOnly = True
        Me.Grid.RowHeadersVisible = False
        Me.Grid.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.Grid.ShowCellErrors = False
        Me.Grid.ShowCellToolTips = False
        Me.Grid.ShowEditingIcon = False
        Me.Grid.ShowRowErrors = False
        Me.Grid.Size = New System.Drawing.Size(240, 233)
        Me.Grid.TabIndex = 0
        '
        'TopPanel
        '
        Me.TopPanel.Location = New System.Drawing.Point(41, 42)
        Me.TopPanel.Name = "TopPanel"
        Me.TopPanel.Size = New System.Drawing.Size(814, 100)
        Me.TopPanel.TabIndex = 2
        '
        'RightPanel
        '
        Me.RightPanel.Location = New System.Drawing.Point(861, 12)
        Me.RightPanel.Name = "RightPanel"
        Me.RightPanel.Size = New System.Drawing.Size(79, 228)
        Me.RightPanel.TabIndex = 4
        '
        'LeftPanel
        '
        Me.LeftPanel.Location = New System.Drawing.Point(25, 163)
        Me.LeftPanel.Name = "LeftPanel"
        Me.LeftPanel.Size = New System.Drawing.Size(56, 100)
        Me.LeftPanel.TabIndex = 5
        '
        'FillPanel
        '
        Me.FillPanel.Location = New System.Drawing.Point(570, 211)
        Me.FillPanel.Name = "FillPanel"
        Me.FillPanel.Size = New System.Drawing.Size(200, 100)
        Me.FillPanel.TabIndex = 6
        '
        'Timer1
        '
        Me.Timer1.Interval = 5000
        '
        'Timer2
        '
        '
        'Timer3
        '
        '
        'VScrollBar1
        '
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(453, 194)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 80)
        Me.VScrollBar1.TabIndex = 7
        '
        'MenuStrip1
        '
        Me.MenuStrip1.AllowMerge = False
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuData, Me.menuDisplay, Me.menuGetQuick})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(963, 24)
        Me.MenuStrip1.TabIndex = 8
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'menuData
        '
        Me.menuData.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuGet, Me.menuAutoTrigger, Me.menuAutoTriggerError, Me.menuSaveData, Me.menuReadData, Me.menuExtract, Me.menuZeroRpmRate, Me.menuValidRpmRate, Me.menuCapturePW, Me.menuAutoTriggerSync})
        Me.menuData.Name = "menuData"
        Me.menuData.Size = New System.Drawing.Size(43, 20)
        Me.menuData.Text = "&Data"
        '
        'menuGet
        '
        Me.menuGet.Name = "menuGet"
        Me.menuGet.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.G), System.Windows.Forms.Keys)
        Me.menuGet.Size = New System.Drawing.Size(274, 22)
        Me.menuGet.Text = "Get"
        '
        'menuAutoTrigger
        '
        Me.menuAutoTrigger.Name = "menuAutoTrigger"
        Me.menuAutoTrigger.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
            Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.menuAutoTrigger.Size = New System.Drawing.Size(274, 22)
        Me.menuAutoTrigger.Text = "Auto Trigger (RPM>100)"
        '
        'menuAutoTriggerError
        '
        Me.menuAutoTriggerError.Name = "menuAutoTriggerError"
        Me.menuAutoTriggerError.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
            Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.menuAutoTriggerError.Size = New System.Drawing.Size(274, 22)
        Me.menuAutoTriggerError.Text = "Auto Trigger (Crank Error)"
        '
        'menuSaveData
        '
        Me.menuSaveData.Name = "menuSaveData"
        Me.menuSaveData.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
            Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.menuSaveData.Size = New System.Drawing.Size(274, 22)
        Me.menuSaveData.Text = "Save to a file"
        '
        'menuReadData
        '
        Me.menuReadData.Name = "menuReadData"
        Me.menuReadData.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
            Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.menuReadData.Size = New System.Drawing.Size(274, 22)
        Me.menuReadData.Text = "Read from a file"
        '
        'menuExtract
        '
        Me.menuExtract.Name = "menuExtract"
        Me.menuExtract.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
            Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.menuExtract.Size = New System.Drawing.Size(274, 22)
        Me.menuExtract.Text = "Extract analog data "
        '
        'menuZeroRpmRate
        '
        Me.menuZeroRpmRate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuZeroRpmRate1, Me.menuZeroRpmRate2, Me.menuZeroRpmRate3})
        Me.menuZeroRpmRate.Name = "menuZeroRpmRate"
        Me.menuZeroRpmRate.Size = New System.Drawing.Size(274, 22)
        Me.menuZeroRpmRate.Text = "Zero RPM Sample Rate"
        '
        'menuZeroRpmRate1
        '
        Me.menuZeroRpmRate1.Name = "menuZeroRpmRate1"
        Me.menuZeroRpmRate1.Size = New System.Drawing.Size(119, 22)
        Me.menuZeroRpmRate1.Text = "High"
        '
        'menuZeroRpmRate2
        '
        Me.menuZeroRpmRate2.Name = "menuZeroRpmRate2"
        Me.menuZeroRpmRate2.Size = New System.Drawing.Size(119, 22)
        Me.menuZeroRpmRate2.Text = "Medium"
        '
        'menuZeroRpmRate3
        '
        Me.menuZeroRpmRate3.Name = "menuZeroRpmRate3"
        Me.menuZeroRpmRate3.Size = New System.Drawing.Size(119, 22)
        Me.menuZeroRpmRate3.Text = "Low"
        '
        'menuValidRpmRate
        '
        Me.menuValidRpmRate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuValidRpmRate1, Me.menuValidRpmRate2, Me.menuValidRpmRate3})
        Me.menuValidRpmRate.Name = "menuValidRpmRate"
        Me.menuValidRpmRate.Size = New System.Drawing.Size(274, 22)
        Me.menuValidRpmRate.Text = "Valid RPM Sample Rate"
        '
        'menuValidRpmRate1
        '
        Me.menuValidRpmRate1.Name = "menuValidRpmRate1"
        Me.menuValidRpmRate1.Size = New System.Drawing.Size(119, 22)
        Me.menuValidRpmRate1.Text = "High"
        '
        'menuValidRpmRate2
        '
        Me.menuValidRpmRate2.Name = "menuValidRpmRate2"
        Me.menuValidRpmRate2.Size = New System.Drawing.Size(119, 22)
        Me.menuValidRpmRate2.Text = "Medium"
        '
        'menuValidRpmRate3
        '
        Me.menuValidRpmRate3.Name = "menuValidRpmRate3"
        Me.menuValidRpmRate3.Size = New System.Drawing.Size(119, 22)
        Me.menuValidRpmRate3.Text = "Low"
        '
        'menuCapturePW
        '
        Me.menuCapturePW.Name = "menuCapturePW"
        Me.menuCapturePW.Size = New System.Drawing.Size(274, 22)
        Me.menuCapturePW.Text = "Capture Time Between Teeth"
        '
        'menuDisplay
        '
        Me.menuDisplay.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuRedraw, Me.menuZoomIn, Me.menuZoomOut, Me.menuHideInjectors, Me.menuHideCoils, Me.menuMoveA, Me.menuMoveB})
        Me.menuDisplay.Name = "menuDisplay"
        Me.menuDisplay.Size = New System.Drawing.Size(57, 20)
        Me.menuDisplay.Text = "Displa&y"
        '
        'menuRedraw
        '
        Me.menuRedraw.Name = "menuRedraw"
        Me.menuRedraw.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
            Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.menuRedraw.Size = New System.Drawing.Size(207, 22)
        Me.menuRedraw.Text = "Redraw"
        '
        'menuZoomIn
        '
        Me.menuZoomIn.Name = "menuZoomIn"
        Me.menuZoomIn.Size = New System.Drawing.Size(207, 22)
        Me.menuZoomIn.Text = "Zoom In"
        '
        'menuZoomOut
        '
        Me.menuZoomOut.Name = "menuZoomOut"
        Me.menuZoomOut.Size = New System.Drawing.Size(207, 22)
        Me.menuZoomOut.Text = "Zoom Out"
        '
        'menuHideInjectors
        '
        Me.menuHideInjectors.Name = "menuHideInjectors"
        Me.menuHideInjectors.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
            Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.menuHideInjectors.Size = New System.Drawing.Size(207, 22)
        Me.menuHideInjectors.Text = "Hide Injectors"
        '
        'menuHideCoils
        '
        Me.menuHideCoils.Name = "menuHideCoils"
        Me.menuHideCoils.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt) _
            Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.menuHideCoils.Size = New System.Drawing.Size(207, 22)
        Me.menuHideCoils.Text = "Hide Coils"
        '
        'menuMoveA
        '
        Me.menuMoveA.Name = "menuMoveA"
        Me.menuMoveA.Size = New System.Drawing.Size(207, 22)
        Me.menuMoveA.Text = "Move Cursor A "
        '
        'menuMoveB
        '
        Me.menuMoveB.Name = "menuMoveB"
        Me.menuMoveB.Size = New System.Drawing.Size(207, 22)
        Me.menuMoveB.Text = "Move Cursor B"
        '
        'menuGetQuick
        '
        Me.menuGetQuick.Name = "menuGetQuick"
        Me.menuGetQuick.Size = New System.Drawing.Size(37, 20)
        Me.menuGetQuick.Text = "Get"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuGet1, Me.menuRedraw1, Me.menuZoomIn1, Me.menuZoomOut1, Me.menuHideInjectors1, Me.menuHideCoils1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(212, 136)
        '
        'menuGet1
        '
        Me.menuGet1.Name = "menuGet1"
        Me.menuGet1.ShortcutKeyDisplayString = "Ctrl+G"
        Me.menuGet1.Size = New System.Drawing.Size(211, 22)
        Me.menuGet1.Text = "Get"
        '
        'menuRedraw1
        '
        Me.menuRedraw1.Name = "menuRedraw1"
        Me.menuRedraw1.ShortcutKeyDisplayString = "Ctrl+Alt+D"
        Me.menuRedraw1.Size = New System.Drawing.Size(211, 22)
        Me.menuRedraw1.Text = "reDraw Graph"
        '
        'menuZoomIn1
        '
        Me.menuZoomIn1.Name = "menuZoomIn1"
        Me.menuZoomIn1.ShortcutKeyDisplayString = "+"
        Me.menuZoomIn1.Size = New System.Drawing.Size(211, 22)
        Me.menuZoomIn1.Text = "Zoom In"
        '
        'menuZoomOut1
        '
        Me.menuZoomOut1.Name = "menuZoomOut1"
        Me.menuZoomOut1.ShortcutKeyDisplayString = "-"
        Me.menuZoomOut1.Size = New System.Drawing.Size(211, 22)
        Me.menuZoomOut1.Text = "Zoom Out"
        '
        'menuHideInjectors1
        '
        Me.menuHideInjectors1.Name = "menuHideInjectors1"
        Me.menuHideInjectors1.ShortcutKeyDisplayString = "Ctrl+Alt+I"
        Me.menuHideInjectors1.Size = New System.Drawing.Size(211, 22)
        Me.menuHideInjectors1.Text = "Hide Injectors"
        '
        'menuHideCoils1
        '
        Me.menuHideCoils1.Name = "menuHideCoils1"
        Me.menuHideCoils1.ShortcutKeyDisplayString = "Ctrl+Alt+C"
        Me.menuHideCoils1.Size = New System.Drawing.Size(211, 22)
        Me.menuHideCoils1.Text = "Hide Coils"
        '
        'menuAutoTriggerSync
        '
        Me.menuAutoTriggerSync.Name = "menuAutoTriggerSync"
        Me.menuAutoTriggerSync.Size = New System.Drawing.Size(274, 22)
        Me.menuAutoTriggerSync.Text = "Auto Trigger (Sync)"
        '
        'frmTriggerDiagnostics
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(963, 502)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.FillPanel)
        Me.Controls.Add(Me.LeftPanel)
        Me.Controls.Add(Me.RightPanel)
        Me.Controls.Add(Me.TopPanel)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.MenuStrip1)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTriggerDiagnostics"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmTriggerDiagnostics"
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Grid As System.Windows.Forms.DataGridView
    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents RightPanel As System.Windows.Forms.Panel
    Friend WithEvents LeftPanel As System.Windows.Forms.Panel
    Friend WithEvents FillPanel As System.Windows.Forms.Panel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents menuDisplay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRedraw As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuZoomIn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuZoomOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSaveData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuReadData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuExtract As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHideInjectors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHideCoils As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAutoTrigger As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMoveA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMoveB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuZeroRpmRate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuZeroRpmRate1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuZeroRpmRate2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuZeroRpmRate3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuValidRpmRate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuValidRpmRate1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuValidRpmRate2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuValidRpmRate3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGetQuick As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuZoomIn1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuZoomOut1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRedraw1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHideInjectors1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHideCoils1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGet1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAutoTriggerError As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCapturePW As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAutoTriggerSync As System.Windows.Forms.ToolStripMenuItem
End Class
