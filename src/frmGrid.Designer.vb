<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGrid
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGrid))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GridMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuItemAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemSubtract = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemMultiply = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemDivide = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuInterpolate = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuInterpolateR = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuInterpolateC = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuWeightedAverage = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuWeightedAverageR = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuWeightedAverageC = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemSmartAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemSmartSubtract = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemSmartMultiply = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemSmartDivide = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItemCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuItemPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUndo = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAfrMultiply = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAfrMultiply1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAfrMultiply2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAfrMultiply3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GridMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(93, 130)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Label1"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(45, 91)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(18, 194)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'GridMenuStrip
        '
        Me.GridMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemAdd, Me.MenuItemSubtract, Me.MenuItemMultiply, Me.MenuItemDivide, Me.menuInterpolate, Me.menuInterpolateR, Me.menuInterpolateC, Me.menuWeightedAverage, Me.menuWeightedAverageR, Me.menuWeightedAverageC, Me.MenuItemSmartAdd, Me.MenuItemSmartSubtract, Me.MenuItemSmartMultiply, Me.MenuItemSmartDivide, Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripMenuItem5, Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripMenuItem8, Me.ToolStripMenuItem9, Me.menuItemCopy, Me.menuItemPaste, Me.menuUndo, Me.menuAfrMultiply, Me.menuAfrMultiply1, Me.menuAfrMultiply2, Me.menuAfrMultiply3})
        Me.GridMenuStrip.Name = "GridMenuStrip"
        Me.GridMenuStrip.Size = New System.Drawing.Size(286, 686)
        '
        'MenuItemAdd
        '
        Me.MenuItemAdd.Name = "MenuItemAdd"
        Me.MenuItemAdd.Size = New System.Drawing.Size(285, 22)
        Me.MenuItemAdd.Text = "Add"
        '
        'MenuItemSubtract
        '
        Me.MenuItemSubtract.Name = "MenuItemSubtract"
        Me.MenuItemSubtract.Size = New System.Drawing.Size(285, 22)
        Me.MenuItemSubtract.Text = "Subtract"
        '
        'MenuItemMultiply
        '
        Me.MenuItemMultiply.Name = "MenuItemMultiply"
        Me.MenuItemMultiply.Size = New System.Drawing.Size(285, 22)
        Me.MenuItemMultiply.Text = "Multiply"
        '
        'MenuItemDivide
        '
        Me.MenuItemDivide.Name = "MenuItemDivide"
        Me.MenuItemDivide.Size = New System.Drawing.Size(285, 22)
        Me.MenuItemDivide.Text = "Divide"
        '
        'menuInterpolate
        '
        Me.menuInterpolate.Name = "menuInterpolate"
        Me.menuInterpolate.Size = New System.Drawing.Size(285, 22)
        Me.menuInterpolate.Text = "Interpolate by Row and Column"
        '
        'menuInterpolateR
        '
        Me.menuInterpolateR.Name = "menuInterpolateR"
        Me.menuInterpolateR.Size = New System.Drawing.Size(285, 22)
        Me.menuInterpolateR.Text = "Interpolate by Row"
        '
        'menuInterpolateC
        '
        Me.menuInterpolateC.Name = "menuInterpolateC"
        Me.menuInterpolateC.Size = New System.Drawing.Size(285, 22)
        Me.menuInterpolateC.Text = "Interpolate by Column"
        '
        'menuWeightedAverage
        '
        Me.menuWeightedAverage.Name = "menuWeightedAverage"
        Me.menuWeightedAverage.Size = New System.Drawing.Size(285, 22)
        Me.menuWeightedAverage.Text = "Weighted Average by Row and Column "
        '
        'menuWeightedAverageR
        '
        Me.menuWeightedAverageR.Name = "menuWeightedAverageR"
        Me.menuWeightedAverageR.Size = New System.Drawing.Size(285, 22)
        Me.menuWeightedAverageR.Text = "Weighted Average by Row"
        '
        'menuWeightedAverageC
        '
        Me.menuWeightedAverageC.Name = "menuWeightedAverageC"
        Me.menuWeightedAverageC.Size = New System.Drawing.Size(285, 22)
        Me.menuWeightedAverageC.Text = "Weighted Average by Column"
        '
        'MenuItemSmartAdd
        '
        Me.MenuItemSmartAdd.Name = "MenuItemSmartAdd"
        Me.MenuItemSmartAdd.Size = New System.Drawing.Size(285, 22)
        Me.MenuItemSmartAdd.Text = "Smart Add"
        '
        'MenuItemSmartSubtract
        '
        Me.MenuItemSmartSubtract.Name = "MenuItemSmartSubtract"
        Me.MenuItemSmartSubtract.Size = New System.Drawing.Size(285, 22)
        Me.MenuItemSmartSubtract.Text = "Smart Subtract"
        '
        'MenuItemSmartMultiply
        '
        Me.MenuItemSmartMultiply.Name = "MenuItemSmartMultiply"
        Me.MenuItemSmartMultiply.Size = New System.Drawing.Size(285, 22)
        Me.MenuItemSmartMultiply.Text = "Smart Multiply"
        '
        'MenuItemSmartDivide
        '
        Me.MenuItemSmartDivide.Name = "MenuItemSmartDivide"
        Me.MenuItemSmartDivide.Size = New System.Drawing.Size(285, 22)
        Me.MenuItemSmartDivide.Text = "Smart Divide"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(285, 22)
        Me.ToolStripMenuItem1.Text = "ToolStripMenuItem1"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(285, 22)
        Me.ToolStripMenuItem2.Text = "ToolStripMenuItem2"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(285, 22)
        Me.ToolStripMenuItem3.Text = "ToolStripMenuItem3"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(285, 22)
        Me.ToolStripMenuItem4.Text = "ToolStripMenuItem4"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(285, 22)
        Me.ToolStripMenuItem5.Text = "ToolStripMenuItem5"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(285, 22)
        Me.ToolStripMenuItem6.Text = "ToolStripMenuItem6"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(285, 22)
        Me.ToolStripMenuItem7.Text = "ToolStripMenuItem7"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(285, 22)
        Me.ToolStripMenuItem8.Text = "ToolStripMenuItem8"
        '
        'menuItemCopy
        '
        Me.menuItemCopy.Name = "menuItemCopy"
        Me.menuItemCopy.Size = New System.Drawing.Size(285, 22)
        Me.menuItemCopy.Text = "Copy"
        '
        'menuItemPaste
        '
        Me.menuItemPaste.Name = "menuItemPaste"
        Me.menuItemPaste.Size = New System.Drawing.Size(285, 22)
        Me.menuItemPaste.Text = "Paste"
        '
        'menuUndo
        '
        Me.menuUndo.Name = "menuUndo"
        Me.menuUndo.Size = New System.Drawing.Size(285, 22)
        Me.menuUndo.Text = "Undo"
        '
        'menuAfrMultiply
        '
        Me.menuAfrMultiply.Name = "menuAfrMultiply"
        Me.menuAfrMultiply.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.menuAfrMultiply.Size = New System.Drawing.Size(285, 22)
        Me.menuAfrMultiply.Text = "Lambda/AFR Red Block Multiply"
        '
        'menuAfrMultiply1
        '
        Me.menuAfrMultiply1.Name = "menuAfrMultiply1"
        Me.menuAfrMultiply1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.menuAfrMultiply1.Size = New System.Drawing.Size(285, 22)
        Me.menuAfrMultiply1.Text = "ToolStripMenuItem9"
        '
        'menuAfrMultiply2
        '
        Me.menuAfrMultiply2.Name = "menuAfrMultiply2"
        Me.menuAfrMultiply2.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.menuAfrMultiply2.Size = New System.Drawing.Size(285, 22)
        Me.menuAfrMultiply2.Text = "ToolStripMenuItem9"
        '
        'menuAfrMultiply3
        '
        Me.menuAfrMultiply3.Name = "menuAfrMultiply3"
        Me.menuAfrMultiply3.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.menuAfrMultiply3.Size = New System.Drawing.Size(285, 22)
        Me.menuAfrMultiply3.Text = "ToolStripMenuItem9"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.AllowMerge = False
        Me.MenuStrip1.AutoSize = False
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(312, 22)
        Me.MenuStrip1.Stretch = False
        Me.MenuStrip1.TabIndex = 8
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(285, 22)
        Me.ToolStripMenuItem9.Text = "ToolStripMenuItem9"
        '
        'frmGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(723, 433)
        Me.ContextMenuStrip = Me.GridMenuStrip
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGrid"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmGrid"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GridMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GridMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuItemAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemSubtract As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemMultiply As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemDivide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuInterpolate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemSmartAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemSmartSubtract As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemSmartMultiply As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemSmartDivide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItemPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents menuWeightedAverage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuWeightedAverageR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuWeightedAverageC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuInterpolateR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuInterpolateC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAfrMultiply As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents menuAfrMultiply1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAfrMultiply2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAfrMultiply3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
End Class
