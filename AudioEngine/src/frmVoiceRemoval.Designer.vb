<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVoiceRemoval
    Inherits AudioEngine.frmVSTHolder

    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents GfControlContainer1 As GUIControls.GFControlContainer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVoiceRemoval))
        Me.GfControlContainer1 = New GUIControls.GFControlContainer()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'GfControlContainer1
        '
        Me.GfControlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GfControlContainer1.Location = New System.Drawing.Point(0, 0)
        Me.GfControlContainer1.Name = "GfControlContainer1"
        Me.GfControlContainer1.Size = New System.Drawing.Size(310, 95)
        Me.GfControlContainer1.TabIndex = 2
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'frmVoiceRemoval
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(310, 120)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmVoiceRemoval"
        Me.Text = "Voice Removal"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
