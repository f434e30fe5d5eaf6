<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTractionControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTractionControl))
        Me.gridMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuSmooth = New System.Windows.Forms.ToolStripMenuItem()
        Me.gridMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridMenuStrip
        '
        Me.gridMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuSmooth})
        Me.gridMenuStrip.Name = "gridMenuStrip"
        Me.gridMenuStrip.Size = New System.Drawing.Size(175, 48)
        '
        'menuSmooth
        '
        Me.menuSmooth.Name = "menuSmooth"
        Me.menuSmooth.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.menuSmooth.Size = New System.Drawing.Size(174, 22)
        Me.menuSmooth.Text = "Interpolate"
        '
        'frmTractionControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(357, 206)
        Me.ContextMenuStrip = Me.gridMenuStrip
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTractionControl"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmTractionControl"
        Me.gridMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gridMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuSmooth As System.Windows.Forms.ToolStripMenuItem
End Class
