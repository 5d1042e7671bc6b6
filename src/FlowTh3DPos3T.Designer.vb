<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FlowTh3DPos3T
    Inherits FlowTh3DPos3

    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'Button11
        '
        Me.Button11.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.Button11.Location = New System.Drawing.Point(16, 258)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(80, 24)
        Me.Button11.TabIndex = 43
        Me.Button11.Text = "停止"
        Me.Button11.UseVisualStyleBackColor = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(16, 292)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(136, 17)
        Me.ProgressBar1.TabIndex = 44
        '
        'FlowTh3DPos3T
        '
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Button11)
        Me.Name = "FlowTh3DPos3T"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
