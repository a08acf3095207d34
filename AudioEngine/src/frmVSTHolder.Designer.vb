<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVSTHolder
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVSTHolder))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.BtnPreset = New System.Windows.Forms.ToolStripDropDownButton()
        Me.BtnSave = New System.Windows.Forms.ToolStripSplitButton()
        Me.BtnSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.BtnAutomation = New System.Windows.Forms.ToolStripSplitButton()
        Me.ReadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WriteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BothToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnBypass = New System.Windows.Forms.ToolStripButton()
        Me.CtrlContainer1 = New AudioEngine.ctrlContainer()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.BtnPreset, Me.BtnSave, Me.ToolStripSeparator1, Me.ToolStripLabel2, Me.BtnAutomation, Me.btnBypass})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(330, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(38, 22)
        Me.ToolStripLabel1.Text = "Preset"
        '
        'BtnPreset
        '
        Me.BtnPreset.BackColor = System.Drawing.Color.White
        Me.BtnPreset.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BtnPreset.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnPreset.Image = CType(resources.GetObject("BtnPreset.Image"), System.Drawing.Image)
        Me.BtnPreset.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnPreset.Name = "BtnPreset"
        Me.BtnPreset.Size = New System.Drawing.Size(60, 22)
        Me.BtnPreset.Text = "Default"
        '
        'BtnSave
        '
        Me.BtnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BtnSave.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnSaveAs})
        Me.BtnSave.Image = CType(resources.GetObject("BtnSave.Image"), System.Drawing.Image)
        Me.BtnSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(32, 22)
        Me.BtnSave.Text = "ToolStripSplitButton2"
        Me.BtnSave.ToolTipText = "Save"
        '
        'BtnSaveAs
        '
        Me.BtnSaveAs.Image = My.Resources.Resources.SaveAs16
        Me.BtnSaveAs.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BtnSaveAs.Name = "BtnSaveAs"
        Me.BtnSaveAs.Size = New System.Drawing.Size(152, 22)
        Me.BtnSaveAs.Text = "Save as..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(62, 22)
        Me.ToolStripLabel2.Text = "Automation"
        '
        'BtnAutomation
        '
        Me.BtnAutomation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BtnAutomation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReadToolStripMenuItem, Me.WriteToolStripMenuItem, Me.BothToolStripMenuItem})
        Me.BtnAutomation.Image = CType(resources.GetObject("BtnAutomation.Image"), System.Drawing.Image)
        Me.BtnAutomation.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnAutomation.Name = "BtnAutomation"
        Me.BtnAutomation.Size = New System.Drawing.Size(48, 22)
        Me.BtnAutomation.Text = "Read"
        '
        'ReadToolStripMenuItem
        '
        Me.ReadToolStripMenuItem.Name = "ReadToolStripMenuItem"
        Me.ReadToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.ReadToolStripMenuItem.Text = "Read"
        '
        'WriteToolStripMenuItem
        '
        Me.WriteToolStripMenuItem.Name = "WriteToolStripMenuItem"
        Me.WriteToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.WriteToolStripMenuItem.Text = "Write"
        '
        'BothToolStripMenuItem
        '
        Me.BothToolStripMenuItem.Name = "BothToolStripMenuItem"
        Me.BothToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.BothToolStripMenuItem.Text = "Both"
        '
        'btnBypass
        '
        Me.btnBypass.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBypass.Image = CType(resources.GetObject("btnBypass.Image"), System.Drawing.Image)
        Me.btnBypass.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBypass.Name = "btnBypass"
        Me.btnBypass.Size = New System.Drawing.Size(45, 22)
        Me.btnBypass.Text = "Bypass"
        Me.btnBypass.ToolTipText = "Bypass effect"
        '
        'CtrlContainer1
        '
        Me.CtrlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtrlContainer1.Location = New System.Drawing.Point(0, 25)
        Me.CtrlContainer1.Name = "CtrlContainer1"
        Me.CtrlContainer1.Size = New System.Drawing.Size(330, 281)
        Me.CtrlContainer1.TabIndex = 1
        '
        'frmVSTHolder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(330, 306)
        Me.Controls.Add(Me.CtrlContainer1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmVSTHolder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmVSTGuiHolder"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BtnSave As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents BtnSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BtnAutomation As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ReadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WriteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BothToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CtrlContainer1 As AudioEngine.ctrlContainer
    Friend WithEvents BtnPreset As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents btnBypass As System.Windows.Forms.ToolStripButton
End Class
