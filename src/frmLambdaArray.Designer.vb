<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLambdaArray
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLambdaArray))
        Me.Label1 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.ReloadButton = New System.Windows.Forms.Button
        Me.ResetButton = New System.Windows.Forms.Button
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuDisableLtf = New System.Windows.Forms.ToolStripMenuItem
        Me.menuEnableLtf = New System.Windows.Forms.ToolStripMenuItem
        Me.ResetSelectedButton = New System.Windows.Forms.Button
        Me.ApplySelectedButton = New System.Windows.Forms.Button
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(232, 148)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(66, 123)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 50)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'ReloadButton
        '
        Me.ReloadButton.AutoSize = True
        Me.ReloadButton.Location = New System.Drawing.Point(94, 268)
        Me.ReloadButton.Name = "ReloadButton"
        Me.ReloadButton.Size = New System.Drawing.Size(75, 23)
        Me.ReloadButton.TabIndex = 2
        Me.ReloadButton.Text = "Reload"
        Me.ReloadButton.UseVisualStyleBackColor = True
        '
        'ResetButton
        '
        Me.ResetButton.AutoSize = True
        Me.ResetButton.Location = New System.Drawing.Point(219, 268)
        Me.ResetButton.Name = "ResetButton"
        Me.ResetButton.Size = New System.Drawing.Size(75, 23)
        Me.ResetButton.TabIndex = 3
        Me.ResetButton.Text = "Reset"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'ApplyButton
        '
        Me.ApplyButton.AutoSize = True
        Me.ApplyButton.Location = New System.Drawing.Point(383, 267)
        Me.ApplyButton.Name = "ApplyButton"
        Me.ApplyButton.Size = New System.Drawing.Size(156, 23)
        Me.ApplyButton.TabIndex = 4
        Me.ApplyButton.Text = "Apply LTF to base Fuel Table"
        Me.ApplyButton.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuDisableLtf, Me.menuEnableLtf})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(135, 48)
        '
        'menuDisableLtf
        '
        Me.menuDisableLtf.Name = "menuDisableLtf"
        Me.menuDisableLtf.Size = New System.Drawing.Size(134, 22)
        Me.menuDisableLtf.Text = "Disable LTF"
        '
        'menuEnableLtf
        '
        Me.menuEnableLtf.Name = "menuEnableLtf"
        Me.menuEnableLtf.Size = New System.Drawing.Size(134, 22)
        Me.menuEnableLtf.Text = "Enable LTF"
        '
        'ResetSelectedButton
        '
        Me.ResetSelectedButton.AutoSize = True
        Me.ResetSelectedButton.Location = New System.Drawing.Point(219, 315)
        Me.ResetSelectedButton.Name = "ResetSelectedButton"
        Me.ResetSelectedButton.Size = New System.Drawing.Size(90, 23)
        Me.ResetSelectedButton.TabIndex = 6
        Me.ResetSelectedButton.Text = "Reset Selected"
        Me.ResetSelectedButton.UseVisualStyleBackColor = True
        '
        'ApplySelectedButton
        '
        Me.ApplySelectedButton.AutoSize = True
        Me.ApplySelectedButton.Location = New System.Drawing.Point(383, 315)
        Me.ApplySelectedButton.Name = "ApplySelectedButton"
        Me.ApplySelectedButton.Size = New System.Drawing.Size(201, 23)
        Me.ApplySelectedButton.TabIndex = 7
        Me.ApplySelectedButton.Text = "Apply Selected LTF to base Fuel Table"
        Me.ApplySelectedButton.UseVisualStyleBackColor = True
        '
        'frmLambdaArray
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(631, 364)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.ApplySelectedButton)
        Me.Controls.Add(Me.ResetSelectedButton)
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.ReloadButton)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLambdaArray"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmLambdaArray"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ReloadButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuDisableLtf As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEnableLtf As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetSelectedButton As System.Windows.Forms.Button
    Friend WithEvents ApplySelectedButton As System.Windows.Forms.Button
End Class
