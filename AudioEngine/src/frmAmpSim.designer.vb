Imports AudioEngine.DrateRix
Imports System.ComponentModel
Imports GUIControls

Partial Class frmAmpSim
  Inherits frmVSTHolder

  Friend WithEvents GfControlContainer1 As GUIControls.GFControlContainer
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  Private components As System.ComponentModel.IContainer

  <system.diagnostics.codeanalysis.suppressmessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId:="System.Windows.Forms.Form.set_Text(System.String)")> _
  Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAmpSim))
        Me.GfControlContainer1 = New GUIControls.GFControlContainer
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()

        Me.GfControlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GfControlContainer1.Location = New System.Drawing.Point(0, 0)
        Me.GfControlContainer1.Name = "GfControlContainer1"
        Me.GfControlContainer1.Size = New System.Drawing.Size(450, 95)
        Me.GfControlContainer1.TabIndex = 2
        Me.Timer1.Interval = 50

        Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(450, 120)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAmpSim"
        Me.Text = "AmpSim FX"
        Me.ResumeLayout(False)
        Me.PerformLayout()

  End Sub

End Class
