Partial Class frmTrackEditor
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents RulerPanel As Main.DoubleBufferedPanel
    Friend WithEvents frmThreadTimer As System.Windows.Forms.Timer
    Friend WithEvents btnEditDefault As System.Windows.Forms.Button
    Friend WithEvents btnEditBrush As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PanelContainer As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BtnZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents BtnZoomOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents GfControlContainer1 As GUIControls.GFControlContainer
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents PanelVideo As Main.DoubleBufferedPanel
    Friend WithEvents lblHideVideo As System.Windows.Forms.LinkLabel
    Friend WithEvents btnVideoBarZoomOut As System.Windows.Forms.Button
    Friend WithEvents btnVideoBarZoomIn As System.Windows.Forms.Button
    Friend WithEvents lblSnapshotSize As System.Windows.Forms.Label
    Friend WithEvents btnVZoomIn As System.Windows.Forms.Button
    Friend WithEvents PanelVZoomButtons As System.Windows.Forms.Panel
    Friend WithEvents btnVZoomOut As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents mnuAudChannelGridRClick As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctBtn_Paste1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctBtn_AddAudioFile As System.Windows.Forms.ToolStripMenuItem

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTrackEditor))
        Me.frmThreadTimer = New System.Windows.Forms.Timer(Me.components)
        Me.PanelContainer = New System.Windows.Forms.Panel()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.BtnZoomIn = New System.Windows.Forms.ToolStripButton()
        Me.BtnZoomOut = New System.Windows.Forms.ToolStripButton()
        Me.GfControlContainer1 = New GUIControls.GFControlContainer()
        Me.PanelVZoomButtons = New System.Windows.Forms.Panel()
        Me.btnVZoomIn = New System.Windows.Forms.Button()
        Me.btnVZoomOut = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnVideoBarZoomOut = New System.Windows.Forms.Button()
        Me.btnVideoBarZoomIn = New System.Windows.Forms.Button()
        Me.mnuAudChannelGridRClick = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctBtn_Paste1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctBtn_AddAudioFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelVideo = New Main.DoubleBufferedPanel()
        Me.lblSnapshotSize = New System.Windows.Forms.Label()
        Me.lblHideVideo = New System.Windows.Forms.LinkLabel()
        Me.RulerPanel = New Main.DoubleBufferedPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnEditDefault = New System.Windows.Forms.Button()
        Me.btnEditBrush = New System.Windows.Forms.Button()
        Me.PanelContainer.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.GfControlContainer1.SuspendLayout()
        Me.PanelVZoomButtons.SuspendLayout()
        Me.mnuAudChannelGridRClick.SuspendLayout()
        Me.PanelVideo.SuspendLayout()
        Me.RulerPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmThreadTimer
        '
        Me.frmThreadTimer.Enabled = True
        Me.frmThreadTimer.Interval = 10
        '
        'PanelContainer
        '
        Me.PanelContainer.AllowDrop = True
        Me.PanelContainer.Controls.Add(Me.VScrollBar1)
        Me.PanelContainer.Controls.Add(Me.Panel1)
        Me.PanelContainer.Controls.Add(Me.GfControlContainer1)
        Me.PanelContainer.Location = New System.Drawing.Point(0, 32)
        Me.PanelContainer.Name = "PanelContainer"
        Me.PanelContainer.Size = New System.Drawing.Size(390, 238)
        Me.PanelContainer.TabIndex = 5
        Me.PanelContainer.TabStop = True
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Enabled = False
        Me.VScrollBar1.Location = New System.Drawing.Point(372, 0)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(18, 162)
        Me.VScrollBar1.TabIndex = 5
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 211)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(390, 27)
        Me.Panel1.TabIndex = 7
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.HScrollBar1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(161, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(229, 27)
        Me.Panel3.TabIndex = 4
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 9)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(229, 18)
        Me.HScrollBar1.TabIndex = 3
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ToolStrip1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(161, 27)
        Me.Panel2.TabIndex = 3
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.BtnZoomIn, Me.BtnZoomOut})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 2)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ToolStrip1.Size = New System.Drawing.Size(161, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(37, 22)
        Me.ToolStripLabel1.Text = "Zoom:"
        '
        'BtnZoomIn
        '
        Me.BtnZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BtnZoomIn.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnZoomIn.Image = CType(resources.GetObject("BtnZoomIn.Image"), System.Drawing.Image)
        Me.BtnZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnZoomIn.Name = "BtnZoomIn"
        Me.BtnZoomIn.Size = New System.Drawing.Size(23, 22)
        Me.BtnZoomIn.Text = "+"
        Me.BtnZoomIn.ToolTipText = "Zoom in"
        '
        'BtnZoomOut
        '
        Me.BtnZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BtnZoomOut.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnZoomOut.Image = CType(resources.GetObject("BtnZoomOut.Image"), System.Drawing.Image)
        Me.BtnZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnZoomOut.Name = "BtnZoomOut"
        Me.BtnZoomOut.Size = New System.Drawing.Size(23, 22)
        Me.BtnZoomOut.Text = "-"
        Me.BtnZoomOut.ToolTipText = "Zoom out"
        '
        'GfControlContainer1
        '
        Me.GfControlContainer1.AllowDrop = True
        Me.GfControlContainer1.BackColor = System.Drawing.SystemColors.Control
        Me.GfControlContainer1.Controls.Add(Me.PanelVZoomButtons)
        Me.GfControlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GfControlContainer1.Location = New System.Drawing.Point(0, 0)
        Me.GfControlContainer1.Name = "GfControlContainer1"
        Me.GfControlContainer1.Size = New System.Drawing.Size(390, 238)
        Me.GfControlContainer1.TabIndex = 6
        Me.GfControlContainer1.TabStop = True
        '
        'PanelVZoomButtons
        '
        Me.PanelVZoomButtons.Controls.Add(Me.btnVZoomIn)
        Me.PanelVZoomButtons.Controls.Add(Me.btnVZoomOut)
        Me.PanelVZoomButtons.Location = New System.Drawing.Point(372, 165)
        Me.PanelVZoomButtons.Name = "PanelVZoomButtons"
        Me.PanelVZoomButtons.Size = New System.Drawing.Size(18, 38)
        Me.PanelVZoomButtons.TabIndex = 1
        '
        'btnVZoomIn
        '
        Me.btnVZoomIn.BackgroundImage = CType(resources.GetObject("btnVZoomIn.BackgroundImage"), System.Drawing.Image)
        Me.btnVZoomIn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnVZoomIn.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.btnVZoomIn.Location = New System.Drawing.Point(0, 0)
        Me.btnVZoomIn.Margin = New System.Windows.Forms.Padding(4)
        Me.btnVZoomIn.Name = "btnVZoomIn"
        Me.btnVZoomIn.Size = New System.Drawing.Size(19, 19)
        Me.btnVZoomIn.TabIndex = 0
        Me.btnVZoomIn.Tag = "1"
        Me.ToolTip1.SetToolTip(Me.btnVZoomIn, "Vertical Zoom in")
        Me.btnVZoomIn.UseVisualStyleBackColor = True
        '
        'btnVZoomOut
        '
        Me.btnVZoomOut.BackgroundImage = CType(resources.GetObject("btnVZoomOut.BackgroundImage"), System.Drawing.Image)
        Me.btnVZoomOut.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnVZoomOut.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnVZoomOut.Location = New System.Drawing.Point(0, 18)
        Me.btnVZoomOut.Margin = New System.Windows.Forms.Padding(4)
        Me.btnVZoomOut.Name = "btnVZoomOut"
        Me.btnVZoomOut.Size = New System.Drawing.Size(19, 19)
        Me.btnVZoomOut.TabIndex = 0
        Me.btnVZoomOut.Tag = "-1"
        Me.ToolTip1.SetToolTip(Me.btnVZoomOut, "Vertical Zoom Out")
        Me.btnVZoomOut.UseVisualStyleBackColor = True
        '
        'btnVideoBarZoomOut
        '
        Me.btnVideoBarZoomOut.BackgroundImage = My.Resources.Resources.trkEditor_ZoomOut
        Me.btnVideoBarZoomOut.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnVideoBarZoomOut.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVideoBarZoomOut.Location = New System.Drawing.Point(304, 2)
        Me.btnVideoBarZoomOut.Name = "btnVideoBarZoomOut"
        Me.btnVideoBarZoomOut.Size = New System.Drawing.Size(21, 20)
        Me.btnVideoBarZoomOut.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.btnVideoBarZoomOut, "Smaller snapshots")
        Me.btnVideoBarZoomOut.UseVisualStyleBackColor = True
        '
        'btnVideoBarZoomIn
        '
        Me.btnVideoBarZoomIn.BackgroundImage = My.Resources.Resources.trkEditor_ZoomIn
        Me.btnVideoBarZoomIn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnVideoBarZoomIn.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVideoBarZoomIn.Location = New System.Drawing.Point(280, 2)
        Me.btnVideoBarZoomIn.Name = "btnVideoBarZoomIn"
        Me.btnVideoBarZoomIn.Size = New System.Drawing.Size(21, 20)
        Me.btnVideoBarZoomIn.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.btnVideoBarZoomIn, "Larger Snapshots")
        Me.btnVideoBarZoomIn.UseVisualStyleBackColor = True
        '
        'mnuAudChannelGridRClick
        '
        Me.mnuAudChannelGridRClick.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctBtn_Paste1, Me.ToolStripMenuItem1, Me.ctBtn_AddAudioFile})
        Me.mnuAudChannelGridRClick.Name = "mnuAudChannelGridRClick"
        Me.mnuAudChannelGridRClick.Size = New System.Drawing.Size(163, 54)
        '
        'ctBtn_Paste1
        '
        Me.ctBtn_Paste1.Name = "ctBtn_Paste1"
        Me.ctBtn_Paste1.Size = New System.Drawing.Size(162, 22)
        Me.ctBtn_Paste1.Text = "Paste"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(159, 6)
        '
        'ctBtn_AddAudioFile
        '
        Me.ctBtn_AddAudioFile.Name = "ctBtn_AddAudioFile"
        Me.ctBtn_AddAudioFile.Size = New System.Drawing.Size(162, 22)
        Me.ctBtn_AddAudioFile.Text = "Add audio file..."
        '
        'PanelVideo
        '
        Me.PanelVideo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelVideo.Controls.Add(Me.lblSnapshotSize)
        Me.PanelVideo.Controls.Add(Me.btnVideoBarZoomOut)
        Me.PanelVideo.Controls.Add(Me.btnVideoBarZoomIn)
        Me.PanelVideo.Controls.Add(Me.lblHideVideo)
        Me.PanelVideo.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelVideo.Location = New System.Drawing.Point(0, 31)
        Me.PanelVideo.Name = "PanelVideo"
        Me.PanelVideo.Size = New System.Drawing.Size(698, 39)
        Me.PanelVideo.TabIndex = 6
        Me.PanelVideo.Visible = False
        '
        'lblSnapshotSize
        '
        Me.lblSnapshotSize.AutoSize = True
        Me.lblSnapshotSize.Location = New System.Drawing.Point(201, 6)
        Me.lblSnapshotSize.Name = "lblSnapshotSize"
        Me.lblSnapshotSize.Size = New System.Drawing.Size(73, 13)
        Me.lblSnapshotSize.TabIndex = 2
        Me.lblSnapshotSize.Text = "Snapshot size"
        '
        'lblHideVideo
        '
        Me.lblHideVideo.AutoSize = True
        Me.lblHideVideo.Location = New System.Drawing.Point(3, 6)
        Me.lblHideVideo.Name = "lblHideVideo"
        Me.lblHideVideo.Size = New System.Drawing.Size(96, 13)
        Me.lblHideVideo.TabIndex = 0
        Me.lblHideVideo.TabStop = True
        Me.lblHideVideo.Text = "Hide Snapshot Bar"
        '
        'RulerPanel
        '
        Me.RulerPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.RulerPanel.Controls.Add(Me.Label1)
        Me.RulerPanel.Controls.Add(Me.btnEditDefault)
        Me.RulerPanel.Controls.Add(Me.btnEditBrush)
        Me.RulerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.RulerPanel.Location = New System.Drawing.Point(0, 0)
        Me.RulerPanel.Name = "RulerPanel"
        Me.RulerPanel.Size = New System.Drawing.Size(698, 31)
        Me.RulerPanel.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Edit Mode"
        '
        'btnEditDefault
        '
        Me.btnEditDefault.Image = My.Resources.Resources.MousePointer
        Me.btnEditDefault.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditDefault.Location = New System.Drawing.Point(64, 3)
        Me.btnEditDefault.Name = "btnEditDefault"
        Me.btnEditDefault.Size = New System.Drawing.Size(69, 24)
        Me.btnEditDefault.TabIndex = 0
        Me.btnEditDefault.TabStop = False
        Me.btnEditDefault.Text = "Default"
        Me.btnEditDefault.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEditDefault.UseVisualStyleBackColor = True
        '
        'btnEditBrush
        '
        Me.btnEditBrush.Image = My.Resources.Resources.Brush
        Me.btnEditBrush.Location = New System.Drawing.Point(139, 3)
        Me.btnEditBrush.Name = "btnEditBrush"
        Me.btnEditBrush.Size = New System.Drawing.Size(75, 24)
        Me.btnEditBrush.TabIndex = 0
        Me.btnEditBrush.TabStop = False
        Me.btnEditBrush.Text = "Brush"
        Me.btnEditBrush.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEditBrush.UseVisualStyleBackColor = True
        '
        'frmTrackEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(698, 457)
        Me.Controls.Add(Me.PanelVideo)
        Me.Controls.Add(Me.PanelContainer)
        Me.Controls.Add(Me.RulerPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTrackEditor"
        Me.Text = "Track Editor"
        Me.PanelContainer.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.GfControlContainer1.ResumeLayout(False)
        Me.PanelVZoomButtons.ResumeLayout(False)
        Me.mnuAudChannelGridRClick.ResumeLayout(False)
        Me.PanelVideo.ResumeLayout(False)
        Me.PanelVideo.PerformLayout()
        Me.RulerPanel.ResumeLayout(False)
        Me.RulerPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
