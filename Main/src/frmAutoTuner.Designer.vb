<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutoTuner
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAutoTuner))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblNoteN = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.combo1 = New System.Windows.Forms.ToolStripComboBox()
        Me.btnLoad = New System.Windows.Forms.ToolStripButton()
        Me.btnRefresh = New System.Windows.Forms.ToolStripButton()
        Me.btnTest = New System.Windows.Forms.ToolStripButton()
        Me.btnContinue = New System.Windows.Forms.ToolStripButton()
        Me.btnViewFreqBand = New System.Windows.Forms.ToolStripButton()
        Me.btnViewMode = New System.Windows.Forms.ToolStripButton()
        Me.btnDoAvg = New System.Windows.Forms.ToolStripButton()
        Me.btnPeakCheck = New System.Windows.Forms.ToolStripButton()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.Panel2 = New Main.DoubleBufferedPanel()
        Me.Panel1 = New Main.DoubleBufferedPanel()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.btnHarmLeyend = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblNoteN})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 463)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(762, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblNoteN
        '
        Me.lblNoteN.Name = "lblNoteN"
        Me.lblNoteN.Size = New System.Drawing.Size(40, 17)
        Me.lblNoteN.Text = "Note N"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.combo1, Me.btnLoad, Me.btnRefresh, Me.btnTest, Me.btnContinue, Me.btnViewFreqBand, Me.btnViewMode, Me.btnDoAvg, Me.btnPeakCheck, Me.btnHarmLeyend})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(762, 25)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'combo1
        '
        Me.combo1.Name = "combo1"
        Me.combo1.Size = New System.Drawing.Size(121, 25)
        '
        'btnLoad
        '
        Me.btnLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnLoad.Image = CType(resources.GetObject("btnLoad.Image"), System.Drawing.Image)
        Me.btnLoad.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(34, 22)
        Me.btnLoad.Text = "Load"
        '
        'btnRefresh
        '
        Me.btnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(49, 22)
        Me.btnRefresh.Text = "Refresh"
        '
        'btnTest
        '
        Me.btnTest.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnTest.Image = CType(resources.GetObject("btnTest.Image"), System.Drawing.Image)
        Me.btnTest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(32, 22)
        Me.btnTest.Text = "Test"
        '
        'btnContinue
        '
        Me.btnContinue.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnContinue.Image = CType(resources.GetObject("btnContinue.Image"), System.Drawing.Image)
        Me.btnContinue.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(77, 22)
        Me.btnContinue.Text = "Save to audio"
        '
        'btnViewFreqBand
        '
        Me.btnViewFreqBand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnViewFreqBand.Image = CType(resources.GetObject("btnViewFreqBand.Image"), System.Drawing.Image)
        Me.btnViewFreqBand.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnViewFreqBand.Name = "btnViewFreqBand"
        Me.btnViewFreqBand.Size = New System.Drawing.Size(83, 22)
        Me.btnViewFreqBand.Text = "View freq band"
        '
        'btnViewMode
        '
        Me.btnViewMode.CheckOnClick = True
        Me.btnViewMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnViewMode.Image = CType(resources.GetObject("btnViewMode.Image"), System.Drawing.Image)
        Me.btnViewMode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnViewMode.Name = "btnViewMode"
        Me.btnViewMode.Size = New System.Drawing.Size(62, 22)
        Me.btnViewMode.Text = "View Mode"
        '
        'btnDoAvg
        '
        Me.btnDoAvg.CheckOnClick = True
        Me.btnDoAvg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDoAvg.Image = CType(resources.GetObject("btnDoAvg.Image"), System.Drawing.Image)
        Me.btnDoAvg.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDoAvg.Name = "btnDoAvg"
        Me.btnDoAvg.Size = New System.Drawing.Size(46, 22)
        Me.btnDoAvg.Text = "Do Avg"
        '
        'btnPeakCheck
        '
        Me.btnPeakCheck.CheckOnClick = True
        Me.btnPeakCheck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPeakCheck.Image = CType(resources.GetObject("btnPeakCheck.Image"), System.Drawing.Image)
        Me.btnPeakCheck.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPeakCheck.Name = "btnPeakCheck"
        Me.btnPeakCheck.Size = New System.Drawing.Size(89, 22)
        Me.btnPeakCheck.Text = "PeakCheckMode"
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.Location = New System.Drawing.Point(744, 25)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(18, 438)
        Me.VScrollBar1.TabIndex = 3
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Location = New System.Drawing.Point(0, 373)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(170, 90)
        Me.Panel2.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.HScrollBar1)
        Me.Panel1.Location = New System.Drawing.Point(0, 28)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(441, 313)
        Me.Panel1.TabIndex = 1
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HScrollBar1.LargeChange = 10000
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 295)
        Me.HScrollBar1.Maximum = 150000
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(441, 18)
        Me.HScrollBar1.SmallChange = 512
        Me.HScrollBar1.TabIndex = 0
        '
        'btnHarmLeyend
        '
        Me.btnHarmLeyend.CheckOnClick = True
        Me.btnHarmLeyend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnHarmLeyend.Image = CType(resources.GetObject("btnHarmLeyend.Image"), System.Drawing.Image)
        Me.btnHarmLeyend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHarmLeyend.Name = "btnHarmLeyend"
        Me.btnHarmLeyend.Size = New System.Drawing.Size(125, 22)
        Me.btnHarmLeyend.Text = "Show Posible Harmonics"
        '
        'frmAutoTuner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(762, 485)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Name = "frmAutoTuner"
        Me.Text = "frmAutoTuner"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Panel1 As Main.DoubleBufferedPanel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents combo1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLoad As System.Windows.Forms.ToolStripButton
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents btnTest As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnContinue As System.Windows.Forms.ToolStripButton
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents btnViewFreqBand As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnViewMode As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblNoteN As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnDoAvg As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel2 As Main.DoubleBufferedPanel
    Friend WithEvents btnPeakCheck As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnHarmLeyend As System.Windows.Forms.ToolStripButton
End Class
