<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDisplay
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDisplay))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuDefault1 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuDefault2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.menuInlcudeDigital = New System.Windows.Forms.ToolStripMenuItem
        Me.menuSave = New System.Windows.Forms.ToolStripMenuItem
        Me.menuRead = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuDefault1, Me.menuDefault2, Me.menuSave, Me.menuRead, Me.ToolStripSeparator1, Me.menuInlcudeDigital})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(256, 142)
        '
        'menuDefault1
        '
        Me.menuDefault1.Name = "menuDefault1"
        Me.menuDefault1.Size = New System.Drawing.Size(255, 22)
        Me.menuDefault1.Text = "Standard Display: Engine Data"
        '
        'menuDefault2
        '
        Me.menuDefault2.Name = "menuDefault2"
        Me.menuDefault2.Size = New System.Drawing.Size(255, 22)
        Me.menuDefault2.Text = "Standard Display: Lambda Control"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(252, 6)
        '
        'menuInlcudeDigital
        '
        Me.menuInlcudeDigital.Name = "menuInlcudeDigital"
        Me.menuInlcudeDigital.Size = New System.Drawing.Size(255, 22)
        Me.menuInlcudeDigital.Text = "Include Digital Inputs and Outputs"
        '
        'menuSave
        '
        Me.menuSave.Name = "menuSave"
        Me.menuSave.Size = New System.Drawing.Size(255, 22)
        Me.menuSave.Text = "Save Display Config to a File"
        '
        'menuRead
        '
        Me.menuRead.Name = "menuRead"
        Me.menuRead.Size = New System.Drawing.Size(255, 22)
        Me.menuRead.Text = "Read Display Config from a File"
        '
        'frmDisplay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(535, 287)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDisplay"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmDisplay"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuInlcudeDigital As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDefault1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDefault2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRead As System.Windows.Forms.ToolStripMenuItem

End Class
