Imports AudioEngine.DrateRix

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompressor
    Inherits AudioEngine.frmVSTHolder

    Public WithEvents VSTCompressor As FxCompressor
    Private WithEvents ThresholdCtrl As New GUIControls.GFPotParameter("Threshold", "dB", 32, 32)
    Private WithEvents RatioCtrl As New GUIControls.GFPotParameter("Ratio", "", 32, 32)
    Private WithEvents GainCtrl As New GUIControls.GFPotParameter("Gain", "dB", 32, 32)

    Private WithEvents AttackCtrl As New GUIControls.GFTextParameterCtrl("Attack", "ms")
    Private WithEvents ReleaseCtrl As New GUIControls.GFTextParameterCtrl("Release", "ms")

    Private LevelLedCtrl As New GUIControls.GFLedMeterCtrl
    Private ReductionLedCtrl As New GUIControls.GFLedMeterCtrl
    Private lblLevel As New GUIControls.GFLabel("Level", ContentAlignment.TopLeft)
    Private lblReduction As New GUIControls.GFLabel("Reduction", ContentAlignment.TopLeft)

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GfControlContainer1 As GUIControls.GFControlContainer

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompressor))
        Me.GfControlContainer1 = New GUIControls.GFControlContainer()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'GfControlContainer1
        '
        Me.GfControlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GfControlContainer1.Location = New System.Drawing.Point(0, 0)
        Me.GfControlContainer1.Name = "GfControlContainer1"
        Me.GfControlContainer1.Size = New System.Drawing.Size(367, 278)
        Me.GfControlContainer1.TabIndex = 2
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 50
        '
        'frmCompressor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(367, 303)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCompressor"
        Me.Text = "Compressor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
