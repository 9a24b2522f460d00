<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSensor3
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSensor3))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.baroCheck = New System.Windows.Forms.CheckBox()
        Me.refCheck = New System.Windows.Forms.CheckBox()
        Me.MyTextBox3 = New quateTra.MyTextBox()
        Me.MyTextBox2 = New quateTra.MyTextBox()
        Me.MyTextBox1 = New quateTra.MyTextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "label1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(39, 71)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "label1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(55, 106)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "label1"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(55, 149)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "label1"
        '
        'baroCheck
        '
        Me.baroCheck.AutoSize = True
        Me.baroCheck.Location = New System.Drawing.Point(58, 189)
        Me.baroCheck.Name = "baroCheck"
        Me.baroCheck.Size = New System.Drawing.Size(134, 17)
        Me.baroCheck.TabIndex = 7
        Me.baroCheck.Text = "Latch After Delay Time"
        Me.baroCheck.UseVisualStyleBackColor = True
        '
        'refCheck
        '
        Me.refCheck.AutoSize = True
        Me.refCheck.Location = New System.Drawing.Point(58, 223)
        Me.refCheck.Name = "refCheck"
        Me.refCheck.Size = New System.Drawing.Size(241, 17)
        Me.refCheck.TabIndex = 8
        Me.refCheck.Text = "The sensor is NOT connected to the manifold"
        Me.refCheck.UseVisualStyleBackColor = True
        '
        'MyTextBox3
        '
        Me.MyTextBox3.Location = New System.Drawing.Point(108, 149)
        Me.MyTextBox3.myFormat = "F1"
        Me.MyTextBox3.myMaxValue = 100.0!
        Me.MyTextBox3.myMinValue = 0.0!
        Me.MyTextBox3.myValue = 0.0!
        Me.MyTextBox3.Name = "MyTextBox3"
        Me.MyTextBox3.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox3.TabIndex = 5
        '
        'MyTextBox2
        '
        Me.MyTextBox2.Location = New System.Drawing.Point(108, 106)
        Me.MyTextBox2.myFormat = "F1"
        Me.MyTextBox2.myMaxValue = 100.0!
        Me.MyTextBox2.myMinValue = 0.0!
        Me.MyTextBox2.myValue = 0.0!
        Me.MyTextBox2.Name = "MyTextBox2"
        Me.MyTextBox2.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox2.TabIndex = 4
        '
        'MyTextBox1
        '
        Me.MyTextBox1.Location = New System.Drawing.Point(108, 68)
        Me.MyTextBox1.myFormat = "F1"
        Me.MyTextBox1.myMaxValue = 100.0!
        Me.MyTextBox1.myMinValue = 0.0!
        Me.MyTextBox1.myValue = 0.0!
        Me.MyTextBox1.Name = "MyTextBox1"
        Me.MyTextBox1.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox1.TabIndex = 3
        '
        'frmSensor3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(521, 292)
        Me.Controls.Add(Me.refCheck)
        Me.Controls.Add(Me.baroCheck)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.MyTextBox3)
        Me.Controls.Add(Me.MyTextBox2)
        Me.Controls.Add(Me.MyTextBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSensor3"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Advanced Barometer Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MyTextBox1 As quateTra.MyTextBox
    Friend WithEvents MyTextBox2 As quateTra.MyTextBox
    Friend WithEvents MyTextBox3 As quateTra.MyTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents baroCheck As System.Windows.Forms.CheckBox
    Friend WithEvents refCheck As System.Windows.Forms.CheckBox

End Class
