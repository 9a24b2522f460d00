<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataAcquisition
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataAcquisition))
        Me.GetDirectoryButton = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.StartButton = New System.Windows.Forms.Button
        Me.BulkButton = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.ChannelButton = New System.Windows.Forms.Button
        Me.eraseButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'GetDirectoryButton
        '
        Me.GetDirectoryButton.Location = New System.Drawing.Point(22, 68)
        Me.GetDirectoryButton.Name = "GetDirectoryButton"
        Me.GetDirectoryButton.size = New System.Drawing.Size(100, 41)
        Me.GetDirectoryButton.TabIndex = 1
        Me.GetDirectoryButton.Text = "Get Directory"
        Me.GetDirectoryButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(232, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Status"
        '
        'StartButton
        '
        Me.StartButton.Location = New System.Drawing.Point(22, 314)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.size = New System.Drawing.Size(100, 40)
        Me.StartButton.TabIndex = 8
        Me.StartButton.Text = "Manual Start"
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'BulkButton
        '
        Me.BulkButton.Location = New System.Drawing.Point(22, 381)
        Me.BulkButton.Name = "BulkButton"
        Me.BulkButton.size = New System.Drawing.Size(100, 40)
        Me.BulkButton.TabIndex = 9
        Me.BulkButton.Text = "Bulk Erase (68 seconds)"
        Me.BulkButton.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(175, 303)
        Me.Label3.Name = "Label3"
        Me.Label3.size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Label3"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(232, 41)
        Me.Label4.Name = "Label4"
        Me.Label4.size = New System.Drawing.Size(37, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Status"
        '
        'ChannelButton
        '
        Me.ChannelButton.Location = New System.Drawing.Point(22, 13)
        Me.ChannelButton.Name = "ChannelButton"
        Me.ChannelButton.size = New System.Drawing.Size(100, 41)
        Me.ChannelButton.TabIndex = 17
        Me.ChannelButton.Text = "Channel Selection"
        Me.ChannelButton.UseVisualStyleBackColor = True
        '
        'eraseButton
        '
        Me.eraseButton.Location = New System.Drawing.Point(22, 146)
        Me.eraseButton.Name = "eraseButton"
        Me.eraseButton.size = New System.Drawing.Size(100, 41)
        Me.eraseButton.TabIndex = 18
        Me.eraseButton.Text = "Erase Files"
        Me.eraseButton.UseVisualStyleBackColor = True
        '
        'frmDataAcquisition
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(702, 462)
        Me.Controls.Add(Me.eraseButton)
        Me.Controls.Add(Me.ChannelButton)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BulkButton)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GetDirectoryButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDataAcquisition"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmDataAcquisition"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GetDirectoryButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents BulkButton As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ChannelButton As System.Windows.Forms.Button
    Friend WithEvents eraseButton As System.Windows.Forms.Button
End Class
