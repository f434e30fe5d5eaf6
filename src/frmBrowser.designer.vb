<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBrowser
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBrowser))
        Me.rtb = New System.Windows.Forms.RichTextBox
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.zoomMinusButton = New System.Windows.Forms.ToolStripButton
        Me.zoomPlusButton = New System.Windows.Forms.ToolStripButton
        Me.ZoomTextBox = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.FindTextBox = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'rtb
        '
        Me.rtb.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtb.Location = New System.Drawing.Point(208, 120)
        Me.rtb.Name = "rtb"
        Me.rtb.Size = New System.Drawing.Size(100, 96)
        Me.rtb.TabIndex = 0
        Me.rtb.Text = ""
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.zoomMinusButton, Me.zoomPlusButton, Me.ZoomTextBox, Me.ToolStripSeparator1, Me.FindTextBox})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(760, 25)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'zoomMinusButton
        '
        Me.zoomMinusButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.zoomMinusButton.Image = CType(resources.GetObject("zoomMinusButton.Image"), System.Drawing.Image)
        Me.zoomMinusButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.zoomMinusButton.Name = "zoomMinusButton"
        Me.zoomMinusButton.Size = New System.Drawing.Size(23, 22)
        '
        'zoomPlusButton
        '
        Me.zoomPlusButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.zoomPlusButton.Image = CType(resources.GetObject("zoomPlusButton.Image"), System.Drawing.Image)
        Me.zoomPlusButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.zoomPlusButton.Name = "zoomPlusButton"
        Me.zoomPlusButton.Size = New System.Drawing.Size(23, 22)
        Me.zoomPlusButton.Text = "ToolStripButton1"
        '
        'ZoomTextBox
        '
        Me.ZoomTextBox.Name = "ZoomTextBox"
        Me.ZoomTextBox.Size = New System.Drawing.Size(50, 25)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Margin = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'FindTextBox
        '
        Me.FindTextBox.Name = "FindTextBox"
        Me.FindTextBox.Size = New System.Drawing.Size(100, 25)
        '
        'frmBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 482)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.rtb)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBrowser"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmBrowser"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rtb As System.Windows.Forms.RichTextBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents zoomMinusButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents zoomPlusButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FindTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ZoomTextBox As System.Windows.Forms.ToolStripTextBox
End Class
