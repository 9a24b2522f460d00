<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFuelAngle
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFuelAngle))
        Me.myGrid1 = New quateTra.MyOtherDataGridView()
        Me.GridMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuItemAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemSubtract = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemMultiply = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemDivide = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItemSmooth = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.myGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GridMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'myGrid1
        '
        Me.myGrid1.AllowUserToAddRows = False
        Me.myGrid1.AllowUserToDeleteRows = False
        Me.myGrid1.AllowUserToResizeColumns = False
        Me.myGrid1.AllowUserToResizeRows = False
        Me.myGrid1.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.myGrid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.myGrid1.EnableHeadersVisualStyles = False
        Me.myGrid1.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.myGrid1.Location = New System.Drawing.Point(0, 0)
        Me.myGrid1.MyTypeFlag = 0
        Me.myGrid1.MyUnitFlag = 0
        Me.myGrid1.Name = "myGrid1"
        Me.myGrid1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.myGrid1.ShowCellErrors = False
        Me.myGrid1.ShowCellToolTips = False
        Me.myGrid1.ShowEditingIcon = False
        Me.myGrid1.ShowRowErrors = False
        Me.myGrid1.Size = New System.Drawing.Size(240, 150)
        Me.myGrid1.TabIndex = 0
        Me.myGrid1.Visible = False
        '
        'GridMenuStrip
        '
        Me.GridMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemAdd, Me.MenuItemSubtract, Me.MenuItemMultiply, Me.MenuItemDivide, Me.MenuItemSmooth})
        Me.GridMenuStrip.Name = "GridMenuStrip"
        Me.GridMenuStrip.Size = New System.Drawing.Size(175, 136)
        '
        'MenuItemAdd
        '
        Me.MenuItemAdd.Name = "MenuItemAdd"
        Me.MenuItemAdd.Size = New System.Drawing.Size(174, 22)
        Me.MenuItemAdd.Text = "Add"
        '
        'MenuItemSubtract
        '
        Me.MenuItemSubtract.Name = "MenuItemSubtract"
        Me.MenuItemSubtract.Size = New System.Drawing.Size(174, 22)
        Me.MenuItemSubtract.Text = "Subtract"
        '
        'MenuItemMultiply
        '
        Me.MenuItemMultiply.Name = "MenuItemMultiply"
        Me.MenuItemMultiply.Size = New System.Drawing.Size(174, 22)
        Me.MenuItemMultiply.Text = "Multiply"
        '
        'MenuItemDivide
        '
        Me.MenuItemDivide.Name = "MenuItemDivide"
        Me.MenuItemDivide.Size = New System.Drawing.Size(174, 22)
        Me.MenuItemDivide.Text = "Divide"
        '
        'MenuItemSmooth
        '
        Me.MenuItemSmooth.Name = "MenuItemSmooth"
        Me.MenuItemSmooth.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.MenuItemSmooth.Size = New System.Drawing.Size(174, 22)
        Me.MenuItemSmooth.Text = "Interpolate"
        '
        'frmFuelAngle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(423, 233)
        Me.ContextMenuStrip = Me.GridMenuStrip
        Me.Controls.Add(Me.myGrid1)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFuelAngle"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmFuelAngle"
        CType(Me.myGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GridMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents myGrid1 As MyOtherDataGridView
    Friend WithEvents GridMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuItemAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemSubtract As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemMultiply As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemDivide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemSmooth As System.Windows.Forms.ToolStripMenuItem

End Class
