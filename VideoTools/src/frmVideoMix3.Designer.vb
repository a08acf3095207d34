Partial Class frmVideoMix3
    Inherits frmVideoMix

	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.tmrUpdatePreview = New System.Windows.Forms.Timer(Me.components)
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'PictureBox1
		'
		Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.PictureBox1.Location = New System.Drawing.Point(5, 164)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(231, 154)
		Me.PictureBox1.TabIndex = 26
		Me.PictureBox1.TabStop = False
		'
		'tmrUpdatePreview
		'
		Me.tmrUpdatePreview.Interval = 250
		'
		'frmVideoMix3
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.ClientSize = New System.Drawing.Size(630, 406)
		Me.Controls.Add(Me.PictureBox1)
		Me.Name = "frmVideoMix3"
		Me.Controls.SetChildIndex(Me.PictureBox1, 0)
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents tmrUpdatePreview As System.Windows.Forms.Timer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

End Class
