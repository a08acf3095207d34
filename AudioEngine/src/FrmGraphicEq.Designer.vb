Partial Class frmGraphicEq
    Inherits frmVSTHolder

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGraphicEq))
        Me.GfControlContainer1 = New GUIControls.GFControlContainer
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'GfControlContainer1
        '
        Me.GfControlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GfControlContainer1.Location = New System.Drawing.Point(0, 0)
        Me.GfControlContainer1.Name = "GfControlContainer1"
        Me.GfControlContainer1.Size = New System.Drawing.Size(550, 215)
        Me.GfControlContainer1.TabIndex = 2
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'frmGraphicEq
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(550, 240)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmGraphicEq"
        Me.Text = "Graphic Equalizer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GfControlContainer1 As GUIControls.GFControlContainer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
