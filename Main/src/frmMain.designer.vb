Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.mainBar = New System.Windows.Forms.ToolStrip
        Me.btnSave = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.btnUndo = New System.Windows.Forms.ToolStripButton
        Me.btnRedo = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.btnCut = New System.Windows.Forms.ToolStripButton
        Me.btnCopy = New System.Windows.Forms.ToolStripButton
        Me.btnPaste = New System.Windows.Forms.ToolStripButton
        Me.btnDelete = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.btnSplit = New System.Windows.Forms.ToolStripButton
        Me.btnClipGain = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.btnPlay = New System.Windows.Forms.ToolStripButton
        Me.btnPause = New System.Windows.Forms.ToolStripButton
        Me.btnStop = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.lblPosition = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnRecord = New System.Windows.Forms.ToolStripSplitButton
        Me.OverlapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PunchInToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PunchInwithMuteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.btnRewind = New System.Windows.Forms.ToolStripButton
        Me.btnBack = New System.Windows.Forms.ToolStripButton
        Me.btnForward = New System.Windows.Forms.ToolStripButton
        Me.btnGoToEnd = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.btnAlign = New System.Windows.Forms.ToolStripDropDownButton
        Me.mnuAlign1 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAlign2 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAlign3 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.btnVolume = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.btnClearMute = New System.Windows.Forms.ToolStripButton
        Me.CrashTestButton = New System.Windows.Forms.ToolStripButton
        Me.btnClearSolo = New System.Windows.Forms.ToolStripButton
        Me.btnLoadMidiTest = New System.Windows.Forms.ToolStripButton
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSave = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuExportTo = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuProjectTools = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCleanUp = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuRecent = New System.Windows.Forms.ToolStripMenuItem
        Me.Item1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuUndo = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRedo = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuSelect = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSelectAll = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSelectNone = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSelectFromTo = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuCut = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPaste = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPasteAt = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.ChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddMusicChannel = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddRecordingChannel = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddAudioChannel = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddAuxiliar = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddSubGroup = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddMain = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuAddMidiChannel = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuVideo = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuVideoVIew = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuVideoView_Snapshotbar = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuVideoView_Video = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAddVideo = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuRemoveVideo = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuInstruments = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuInst_Load = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuViewCurrentVstI = New System.Windows.Forms.ToolStripMenuItem
        Me.DebugMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SetTimeSignatureMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SetTempoMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuConfiguration = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAudioInput = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuShortCuts = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuWebsite = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBuy = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageChannel = New System.Windows.Forms.TabPage
        Me.Panel_ChannelPropertes = New System.Windows.Forms.Panel
        Me.PanelEQButtons = New System.Windows.Forms.Panel
        Me.EQButton7 = New System.Windows.Forms.RadioButton
        Me.EQButton6 = New System.Windows.Forms.RadioButton
        Me.EQButton5 = New System.Windows.Forms.RadioButton
        Me.EQButton4 = New System.Windows.Forms.RadioButton
        Me.EQButton3 = New System.Windows.Forms.RadioButton
        Me.EQButton2 = New System.Windows.Forms.RadioButton
        Me.EQButton1 = New System.Windows.Forms.RadioButton
        Me.btnRecReady = New System.Windows.Forms.Button
        Me.lblEQ = New System.Windows.Forms.Label
        Me.TabControl2 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.PanelEamEffects = New System.Windows.Forms.Panel
        Me.GfEffectPanel6 = New GFEffectPanel
        Me.GfEffectPanel5 = New GFEffectPanel
        Me.GfEffectPanel4 = New GFEffectPanel
        Me.GfEffectPanel3 = New GFEffectPanel
        Me.GfEffectPanel2 = New GFEffectPanel
        Me.GfEffectPanel1 = New GFEffectPanel
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Label1 = New System.Windows.Forms.Label
        Me.fxViewActive = New System.Windows.Forms.LinkLabel
        Me.Label3 = New System.Windows.Forms.Label
        Me.FxTreeView = New System.Windows.Forms.TreeView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblLocked = New System.Windows.Forms.Label
        Me.btnSaveEffects = New System.Windows.Forms.Button
        Me.btnLockFX = New System.Windows.Forms.Button
        Me.fxCheck = New System.Windows.Forms.PictureBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.NoiseGateButton5 = New System.Windows.Forms.RadioButton
        Me.NoiseGateButton4 = New System.Windows.Forms.RadioButton
        Me.NoiseGateButton3 = New System.Windows.Forms.RadioButton
        Me.NoiseGateButton2 = New System.Windows.Forms.RadioButton
        Me.NoiseGateButton1 = New System.Windows.Forms.RadioButton
        Me.lblNoiseGate = New System.Windows.Forms.Label
        Me.lblVoiceRemoval = New System.Windows.Forms.Label
        Me.TrkBarVoiceRemoval = New System.Windows.Forms.TrackBar
        Me.Label4 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.btnSolo = New System.Windows.Forms.Button
        Me.btnMute = New System.Windows.Forms.Button
        Me.lblChannelName = New System.Windows.Forms.Label
        Me.lblVolumeValue = New System.Windows.Forms.Label
        Me.CtrlVolume = New ControlVolume
        Me.Label2 = New System.Windows.Forms.Label
        Me.TrkBarPan = New System.Windows.Forms.TrackBar
        Me.TabPageMusic = New System.Windows.Forms.TabPage
        Me.btnChnTAB_AddMusicFile = New System.Windows.Forms.Button
        Me.MusicEventsView1 = New System.Windows.Forms.ListView
        Me.ColumnTime = New System.Windows.Forms.ColumnHeader
        Me.ColumnTitle = New System.Windows.Forms.ColumnHeader
        Me.frmThreadTimer = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ExportDialog = New System.Windows.Forms.SaveFileDialog
        Me.timerSelectionScroll = New System.Windows.Forms.Timer(Me.components)
        Me.fxContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FxViewMenuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TimerRecReadyActive = New System.Windows.Forms.Timer(Me.components)
        Me.mainBar.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageChannel.SuspendLayout()
        Me.Panel_ChannelPropertes.SuspendLayout()
        Me.PanelEQButtons.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.PanelEamEffects.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.fxCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.TrkBarVoiceRemoval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrkBarPan, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageMusic.SuspendLayout()
        Me.fxContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainBar
        '
        Me.mainBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.mainBar.ImageScalingSize = New System.Drawing.Size(22, 22)
        Me.mainBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSave, Me.ToolStripSeparator3, Me.btnUndo, Me.btnRedo, Me.ToolStripSeparator4, Me.btnCut, Me.btnCopy, Me.btnPaste, Me.btnDelete, Me.ToolStripSeparator10, Me.btnSplit, Me.btnClipGain, Me.ToolStripSeparator5, Me.btnPlay, Me.btnPause, Me.btnStop, Me.ToolStripSeparator1, Me.lblPosition, Me.ToolStripSeparator2, Me.btnRecord, Me.ToolStripSeparator6, Me.btnRewind, Me.btnBack, Me.btnForward, Me.btnGoToEnd, Me.ToolStripSeparator7, Me.btnAlign, Me.ToolStripSeparator8, Me.btnVolume, Me.ToolStripSeparator9, Me.btnClearMute, Me.btnClearSolo, Me.CrashTestButton, Me.btnLoadMidiTest})
        Me.mainBar.Location = New System.Drawing.Point(0, 24)
        Me.mainBar.Name = "mainBar"
        Me.mainBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mainBar.Size = New System.Drawing.Size(956, 29)
        Me.mainBar.TabIndex = 1
        Me.mainBar.Text = "ToolStrip1"
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(26, 26)
        Me.btnSave.Text = "Save"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 29)
        '
        'btnUndo
        '
        Me.btnUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUndo.Enabled = False
        Me.btnUndo.Image = CType(resources.GetObject("btnUndo.Image"), System.Drawing.Image)
        Me.btnUndo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUndo.Name = "btnUndo"
        Me.btnUndo.Size = New System.Drawing.Size(23, 26)
        Me.btnUndo.Text = "Undo"
        '
        'btnRedo
        '
        Me.btnRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRedo.Enabled = False
        Me.btnRedo.Image = CType(resources.GetObject("btnRedo.Image"), System.Drawing.Image)
        Me.btnRedo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRedo.Name = "btnRedo"
        Me.btnRedo.Size = New System.Drawing.Size(23, 26)
        Me.btnRedo.Text = "Redo"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 29)
        '
        'btnCut
        '
        Me.btnCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCut.Image = CType(resources.GetObject("btnCut.Image"), System.Drawing.Image)
        Me.btnCut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCut.Name = "btnCut"
        Me.btnCut.Size = New System.Drawing.Size(23, 26)
        Me.btnCut.Text = "Cut"
        Me.btnCut.ToolTipText = "Cut"
        '
        'btnCopy
        '
        Me.btnCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCopy.Image = CType(resources.GetObject("btnCopy.Image"), System.Drawing.Image)
        Me.btnCopy.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(23, 26)
        Me.btnCopy.Text = "Copy"
        Me.btnCopy.ToolTipText = "Copy"
        '
        'btnPaste
        '
        Me.btnPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPaste.Image = CType(resources.GetObject("btnPaste.Image"), System.Drawing.Image)
        Me.btnPaste.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPaste.Name = "btnPaste"
        Me.btnPaste.Size = New System.Drawing.Size(26, 26)
        Me.btnPaste.Text = "Paste"
        '
        'btnDelete
        '
        Me.btnDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDelete.Image = CType(resources.GetObject("btnDelete.Image"), System.Drawing.Image)
        Me.btnDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(26, 26)
        Me.btnDelete.Text = "Delete"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 29)
        '
        'btnSplit
        '
        Me.btnSplit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSplit.Image = CType(resources.GetObject("btnSplit.Image"), System.Drawing.Image)
        Me.btnSplit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnSplit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSplit.Name = "btnSplit"
        Me.btnSplit.Size = New System.Drawing.Size(23, 26)
        Me.btnSplit.Text = "Split"
        '
        'btnClipGain
        '
        Me.btnClipGain.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnClipGain.Image = CType(resources.GetObject("btnClipGain.Image"), System.Drawing.Image)
        Me.btnClipGain.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnClipGain.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClipGain.Name = "btnClipGain"
        Me.btnClipGain.Size = New System.Drawing.Size(23, 26)
        Me.btnClipGain.Text = "Clip gain"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 29)
        '
        'btnPlay
        '
        Me.btnPlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPlay.Image = CType(resources.GetObject("btnPlay.Image"), System.Drawing.Image)
        Me.btnPlay.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnPlay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(26, 26)
        Me.btnPlay.Text = "Play"
        Me.btnPlay.ToolTipText = "Play"
        '
        'btnPause
        '
        Me.btnPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPause.Image = CType(resources.GetObject("btnPause.Image"), System.Drawing.Image)
        Me.btnPause.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPause.Name = "btnPause"
        Me.btnPause.Size = New System.Drawing.Size(26, 26)
        Me.btnPause.Text = "Pause (Cursor stays at current position)"
        '
        'btnStop
        '
        Me.btnStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStop.Image = CType(resources.GetObject("btnStop.Image"), System.Drawing.Image)
        Me.btnStop.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(26, 26)
        Me.btnStop.Text = "Stop (Cursor goes back)"
        Me.btnStop.ToolTipText = "Stop (Cursor goes back)"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 29)
        '
        'lblPosition
        '
        Me.lblPosition.AutoSize = False
        Me.lblPosition.BackColor = System.Drawing.Color.White
        Me.lblPosition.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblPosition.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(70, 26)
        Me.lblPosition.Text = "0:0"
        Me.lblPosition.ToolTipText = "Current position"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 29)
        '
        'btnRecord
        '
        Me.btnRecord.BackColor = System.Drawing.Color.Transparent
        Me.btnRecord.BackgroundImage = My.Resources.Resources.recbuttonfix
        Me.btnRecord.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnRecord.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OverlapToolStripMenuItem, Me.PunchInToolStripMenuItem, Me.PunchInwithMuteToolStripMenuItem})
        Me.btnRecord.Image = CType(resources.GetObject("btnRecord.Image"), System.Drawing.Image)
        Me.btnRecord.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRecord.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRecord.Name = "btnRecord"
        Me.btnRecord.Size = New System.Drawing.Size(79, 26)
        Me.btnRecord.Text = "Record"
        '
        'OverlapToolStripMenuItem
        '
        Me.OverlapToolStripMenuItem.Name = "OverlapToolStripMenuItem"
        Me.OverlapToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.OverlapToolStripMenuItem.Text = "Overlap"
        Me.OverlapToolStripMenuItem.ToolTipText = "Mixes old recordings with new one"
        '
        'PunchInToolStripMenuItem
        '
        Me.PunchInToolStripMenuItem.Name = "PunchInToolStripMenuItem"
        Me.PunchInToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.PunchInToolStripMenuItem.Text = "Punch in"
        Me.PunchInToolStripMenuItem.ToolTipText = "Replace previous recording with new one"
        '
        'PunchInwithMuteToolStripMenuItem
        '
        Me.PunchInwithMuteToolStripMenuItem.Name = "PunchInwithMuteToolStripMenuItem"
        Me.PunchInwithMuteToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.PunchInwithMuteToolStripMenuItem.Text = "Punch in (with mute)"
        Me.PunchInwithMuteToolStripMenuItem.ToolTipText = "Same as punch in, but also mutes the recording channel"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 29)
        '
        'btnRewind
        '
        Me.btnRewind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRewind.Image = CType(resources.GetObject("btnRewind.Image"), System.Drawing.Image)
        Me.btnRewind.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRewind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRewind.Name = "btnRewind"
        Me.btnRewind.Size = New System.Drawing.Size(26, 26)
        Me.btnRewind.Text = "Go to start"
        Me.btnRewind.ToolTipText = "Go to start"
        '
        'btnBack
        '
        Me.btnBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBack.Image = CType(resources.GetObject("btnBack.Image"), System.Drawing.Image)
        Me.btnBack.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnBack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(26, 26)
        Me.btnBack.Text = "Rewind"
        '
        'btnForward
        '
        Me.btnForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnForward.Image = CType(resources.GetObject("btnForward.Image"), System.Drawing.Image)
        Me.btnForward.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnForward.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnForward.Name = "btnForward"
        Me.btnForward.Size = New System.Drawing.Size(26, 26)
        Me.btnForward.Text = "Forward"
        '
        'btnGoToEnd
        '
        Me.btnGoToEnd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGoToEnd.Image = CType(resources.GetObject("btnGoToEnd.Image"), System.Drawing.Image)
        Me.btnGoToEnd.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnGoToEnd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGoToEnd.Name = "btnGoToEnd"
        Me.btnGoToEnd.Size = New System.Drawing.Size(26, 26)
        Me.btnGoToEnd.Text = "Go to end"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 29)
        '
        'btnAlign
        '
        Me.btnAlign.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnAlign.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAlign1, Me.mnuAlign2, Me.mnuAlign3})
        Me.btnAlign.Image = CType(resources.GetObject("btnAlign.Image"), System.Drawing.Image)
        Me.btnAlign.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnAlign.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAlign.Name = "btnAlign"
        Me.btnAlign.Size = New System.Drawing.Size(35, 26)
        Me.btnAlign.Text = "Align"
        '
        'mnuAlign1
        '
        Me.mnuAlign1.Name = "mnuAlign1"
        Me.mnuAlign1.Size = New System.Drawing.Size(116, 22)
        Me.mnuAlign1.Tag = "0"
        Me.mnuAlign1.Text = "None"
        '
        'mnuAlign2
        '
        Me.mnuAlign2.Name = "mnuAlign2"
        Me.mnuAlign2.Size = New System.Drawing.Size(116, 22)
        Me.mnuAlign2.Tag = "1"
        Me.mnuAlign2.Text = "1 Sec"
        '
        'mnuAlign3
        '
        Me.mnuAlign3.Name = "mnuAlign3"
        Me.mnuAlign3.Size = New System.Drawing.Size(116, 22)
        Me.mnuAlign3.Tag = "5"
        Me.mnuAlign3.Text = "5 Secs"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 29)
        '
        'btnVolume
        '
        Me.btnVolume.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnVolume.Image = CType(resources.GetObject("btnVolume.Image"), System.Drawing.Image)
        Me.btnVolume.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnVolume.Name = "btnVolume"
        Me.btnVolume.Size = New System.Drawing.Size(61, 26)
        Me.btnVolume.Text = "Vol: 100%"
        Me.btnVolume.ToolTipText = "Main Volume, click to change"
        Me.btnVolume.Visible = False
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 29)
        '
        'btnClearMute
        '
        Me.btnClearMute.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnClearMute.Image = CType(resources.GetObject("btnClearMute.Image"), System.Drawing.Image)
        Me.btnClearMute.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClearMute.Name = "btnClearMute"
        Me.btnClearMute.Size = New System.Drawing.Size(63, 26)
        Me.btnClearMute.Text = "Clear Mute"
        '
        'CrashTestButton
        '
        Me.CrashTestButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CrashTestButton.Image = CType(resources.GetObject("CrashTestButton.Image"), System.Drawing.Image)
        Me.CrashTestButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CrashTestButton.Name = "CrashTestButton"
        Me.CrashTestButton.Size = New System.Drawing.Size(78, 26)
        Me.CrashTestButton.Text = "Show Add File"
        Me.CrashTestButton.Visible = False
        '
        'btnClearSolo
        '
        Me.btnClearSolo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnClearSolo.Image = CType(resources.GetObject("btnClearSolo.Image"), System.Drawing.Image)
        Me.btnClearSolo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClearSolo.Name = "btnClearSolo"
        Me.btnClearSolo.Size = New System.Drawing.Size(59, 26)
        Me.btnClearSolo.Text = "Clear Solo"
        '
        'btnLoadMidiTest
        '
        Me.btnLoadMidiTest.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnLoadMidiTest.Image = CType(resources.GetObject("btnLoadMidiTest.Image"), System.Drawing.Image)
        Me.btnLoadMidiTest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLoadMidiTest.Name = "btnLoadMidiTest"
        Me.btnLoadMidiTest.Size = New System.Drawing.Size(55, 26)
        Me.btnLoadMidiTest.Text = "Load Midi"
        Me.btnLoadMidiTest.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ChannelToolStripMenuItem, Me.mnuVideo, Me.mnuInstruments, Me.DebugMenuItem, Me.mnuOptions, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(956, 24)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.mnuOpen, Me.mnuSave, Me.mnuSaveAs, Me.ToolStripMenuItem2, Me.mnuExportTo, Me.mnuProjectTools, Me.ToolStripMenuItem3, Me.mnuRecent, Me.ToolStripMenuItem8, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(53, 20)
        Me.FileToolStripMenuItem.Text = "Project"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Image = My.Resources.Resources.New16
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.NewToolStripMenuItem.Text = "New"
        '
        'mnuOpen
        '
        Me.mnuOpen.Image = My.Resources.Resources.Open16
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuOpen.Size = New System.Drawing.Size(151, 22)
        Me.mnuOpen.Text = "Open"
        '
        'mnuSave
        '
        Me.mnuSave.Image = My.Resources.Resources.Save
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuSave.Size = New System.Drawing.Size(151, 22)
        Me.mnuSave.Text = "Save"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Name = "mnuSaveAs"
        Me.mnuSaveAs.Size = New System.Drawing.Size(151, 22)
        Me.mnuSaveAs.Text = "Save as..."
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(148, 6)
        '
        'mnuExportTo
        '
        Me.mnuExportTo.Name = "mnuExportTo"
        Me.mnuExportTo.Size = New System.Drawing.Size(151, 22)
        Me.mnuExportTo.Text = "Export..."
        '
        'mnuProjectTools
        '
        Me.mnuProjectTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCleanUp})
        Me.mnuProjectTools.Name = "mnuProjectTools"
        Me.mnuProjectTools.Size = New System.Drawing.Size(151, 22)
        Me.mnuProjectTools.Text = "Tools"
        '
        'mnuCleanUp
        '
        Me.mnuCleanUp.Name = "mnuCleanUp"
        Me.mnuCleanUp.Size = New System.Drawing.Size(127, 22)
        Me.mnuCleanUp.Text = "Clean up"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(148, 6)
        '
        'mnuRecent
        '
        Me.mnuRecent.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Item1ToolStripMenuItem})
        Me.mnuRecent.Name = "mnuRecent"
        Me.mnuRecent.Size = New System.Drawing.Size(151, 22)
        Me.mnuRecent.Text = "Recent"
        '
        'Item1ToolStripMenuItem
        '
        Me.Item1ToolStripMenuItem.Name = "Item1ToolStripMenuItem"
        Me.Item1ToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.Item1ToolStripMenuItem.Text = "Item1"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(148, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUndo, Me.mnuRedo, Me.ToolStripMenuItem6, Me.mnuSelect, Me.ToolStripSeparator11, Me.mnuCut, Me.mnuCopy, Me.mnuPaste, Me.mnuPasteAt, Me.ToolStripMenuItem7, Me.mnuDelete})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'mnuUndo
        '
        Me.mnuUndo.Image = CType(resources.GetObject("mnuUndo.Image"), System.Drawing.Image)
        Me.mnuUndo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuUndo.Name = "mnuUndo"
        Me.mnuUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.mnuUndo.Size = New System.Drawing.Size(150, 22)
        Me.mnuUndo.Text = "Undo"
        '
        'mnuRedo
        '
        Me.mnuRedo.Image = My.Resources.Resources.icon_redo
        Me.mnuRedo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuRedo.Name = "mnuRedo"
        Me.mnuRedo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.mnuRedo.Size = New System.Drawing.Size(150, 22)
        Me.mnuRedo.Text = "Redo"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(147, 6)
        '
        'mnuSelect
        '
        Me.mnuSelect.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSelectAll, Me.mnuSelectNone, Me.mnuSelectFromTo})
        Me.mnuSelect.Name = "mnuSelect"
        Me.mnuSelect.Size = New System.Drawing.Size(150, 22)
        Me.mnuSelect.Text = "Select"
        '
        'mnuSelectAll
        '
        Me.mnuSelectAll.Name = "mnuSelectAll"
        Me.mnuSelectAll.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.mnuSelectAll.Size = New System.Drawing.Size(220, 22)
        Me.mnuSelectAll.Text = "Select All"
        '
        'mnuSelectNone
        '
        Me.mnuSelectNone.Name = "mnuSelectNone"
        Me.mnuSelectNone.ShortcutKeyDisplayString = "Esc"
        Me.mnuSelectNone.Size = New System.Drawing.Size(220, 22)
        Me.mnuSelectNone.Text = "Select none"
        '
        'mnuSelectFromTo
        '
        Me.mnuSelectFromTo.Name = "mnuSelectFromTo"
        Me.mnuSelectFromTo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.mnuSelectFromTo.Size = New System.Drawing.Size(220, 22)
        Me.mnuSelectFromTo.Text = "Select from ... to ..."
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(147, 6)
        '
        'mnuCut
        '
        Me.mnuCut.Image = CType(resources.GetObject("mnuCut.Image"), System.Drawing.Image)
        Me.mnuCut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuCut.Name = "mnuCut"
        Me.mnuCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.mnuCut.Size = New System.Drawing.Size(150, 22)
        Me.mnuCut.Text = "Cut"
        '
        'mnuCopy
        '
        Me.mnuCopy.Image = CType(resources.GetObject("mnuCopy.Image"), System.Drawing.Image)
        Me.mnuCopy.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnuCopy.Size = New System.Drawing.Size(150, 22)
        Me.mnuCopy.Text = "Copy"
        '
        'mnuPaste
        '
        Me.mnuPaste.Image = CType(resources.GetObject("mnuPaste.Image"), System.Drawing.Image)
        Me.mnuPaste.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuPaste.Name = "mnuPaste"
        Me.mnuPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.mnuPaste.Size = New System.Drawing.Size(150, 22)
        Me.mnuPaste.Text = "Paste"
        '
        'mnuPasteAt
        '
        Me.mnuPasteAt.Name = "mnuPasteAt"
        Me.mnuPasteAt.Size = New System.Drawing.Size(150, 22)
        Me.mnuPasteAt.Text = "Paste at..."
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(147, 6)
        '
        'mnuDelete
        '
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Size = New System.Drawing.Size(150, 22)
        Me.mnuDelete.Text = "Delete"
        '
        'ChannelToolStripMenuItem
        '
        Me.ChannelToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddToolStripMenuItem, Me.ToolStripMenuItem5})
        Me.ChannelToolStripMenuItem.Name = "ChannelToolStripMenuItem"
        Me.ChannelToolStripMenuItem.Size = New System.Drawing.Size(58, 20)
        Me.ChannelToolStripMenuItem.Text = "Channel"
        '
        'AddToolStripMenuItem
        '
        Me.AddToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddMusicChannel, Me.mnuAddRecordingChannel, Me.mnuAddAudioChannel, Me.mnuAddAuxiliar, Me.mnuAddSubGroup, Me.mnuAddMain, Me.ToolStripMenuItem4, Me.mnuAddMidiChannel})
        Me.AddToolStripMenuItem.Name = "AddToolStripMenuItem"
        Me.AddToolStripMenuItem.Size = New System.Drawing.Size(104, 22)
        Me.AddToolStripMenuItem.Text = "Add"
        '
        'mnuAddMusicChannel
        '
        Me.mnuAddMusicChannel.Name = "mnuAddMusicChannel"
        Me.mnuAddMusicChannel.Size = New System.Drawing.Size(173, 22)
        Me.mnuAddMusicChannel.Text = "Music Channel"
        '
        'mnuAddRecordingChannel
        '
        Me.mnuAddRecordingChannel.Name = "mnuAddRecordingChannel"
        Me.mnuAddRecordingChannel.Size = New System.Drawing.Size(173, 22)
        Me.mnuAddRecordingChannel.Text = "Recording channel"
        '
        'mnuAddAudioChannel
        '
        Me.mnuAddAudioChannel.Name = "mnuAddAudioChannel"
        Me.mnuAddAudioChannel.Size = New System.Drawing.Size(173, 22)
        Me.mnuAddAudioChannel.Text = "Audio Channel"
        '
        'mnuAddAuxiliar
        '
        Me.mnuAddAuxiliar.Name = "mnuAddAuxiliar"
        Me.mnuAddAuxiliar.Size = New System.Drawing.Size(173, 22)
        Me.mnuAddAuxiliar.Text = "Auxiliar"
        '
        'mnuAddSubGroup
        '
        Me.mnuAddSubGroup.Name = "mnuAddSubGroup"
        Me.mnuAddSubGroup.Size = New System.Drawing.Size(173, 22)
        Me.mnuAddSubGroup.Text = "Subgroup"
        '
        'mnuAddMain
        '
        Me.mnuAddMain.Name = "mnuAddMain"
        Me.mnuAddMain.Size = New System.Drawing.Size(173, 22)
        Me.mnuAddMain.Text = "Main"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(170, 6)
        '
        'mnuAddMidiChannel
        '
        Me.mnuAddMidiChannel.Name = "mnuAddMidiChannel"
        Me.mnuAddMidiChannel.Size = New System.Drawing.Size(173, 22)
        Me.mnuAddMidiChannel.Text = "Midi Channel"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(101, 6)
        '
        'mnuVideo
        '
        Me.mnuVideo.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuVideoVIew, Me.mnuAddVideo, Me.ToolStripMenuItem11, Me.mnuRemoveVideo})
        Me.mnuVideo.Name = "mnuVideo"
        Me.mnuVideo.Size = New System.Drawing.Size(45, 20)
        Me.mnuVideo.Text = "Video"
        '
        'mnuVideoVIew
        '
        Me.mnuVideoVIew.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuVideoView_Snapshotbar, Me.mnuVideoView_Video})
        Me.mnuVideoVIew.Name = "mnuVideoVIew"
        Me.mnuVideoVIew.Size = New System.Drawing.Size(195, 22)
        Me.mnuVideoVIew.Text = "View"
        '
        'mnuVideoView_Snapshotbar
        '
        Me.mnuVideoView_Snapshotbar.Name = "mnuVideoView_Snapshotbar"
        Me.mnuVideoView_Snapshotbar.Size = New System.Drawing.Size(149, 22)
        Me.mnuVideoView_Snapshotbar.Text = "Snapshot bar"
        '
        'mnuVideoView_Video
        '
        Me.mnuVideoView_Video.Name = "mnuVideoView_Video"
        Me.mnuVideoView_Video.Size = New System.Drawing.Size(149, 22)
        Me.mnuVideoView_Video.Text = "Video"
        '
        'mnuAddVideo
        '
        Me.mnuAddVideo.Name = "mnuAddVideo"
        Me.mnuAddVideo.Size = New System.Drawing.Size(195, 22)
        Me.mnuAddVideo.Text = "Add video to project..."
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(192, 6)
        '
        'mnuRemoveVideo
        '
        Me.mnuRemoveVideo.Name = "mnuRemoveVideo"
        Me.mnuRemoveVideo.Size = New System.Drawing.Size(195, 22)
        Me.mnuRemoveVideo.Text = "Remove video"
        '
        'mnuInstruments
        '
        Me.mnuInstruments.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuInst_Load, Me.ToolStripMenuItem1, Me.mnuViewCurrentVstI})
        Me.mnuInstruments.Name = "mnuInstruments"
        Me.mnuInstruments.Size = New System.Drawing.Size(77, 20)
        Me.mnuInstruments.Text = "Instruments"
        '
        'mnuInst_Load
        '
        Me.mnuInst_Load.Name = "mnuInst_Load"
        Me.mnuInst_Load.Size = New System.Drawing.Size(145, 22)
        Me.mnuInst_Load.Text = "Load"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(142, 6)
        '
        'mnuViewCurrentVstI
        '
        Me.mnuViewCurrentVstI.Name = "mnuViewCurrentVstI"
        Me.mnuViewCurrentVstI.Size = New System.Drawing.Size(145, 22)
        Me.mnuViewCurrentVstI.Text = "View current"
        '
        'DebugMenuItem
        '
        Me.DebugMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetTimeSignatureMenuItem, Me.SetTempoMenuItem})
        Me.DebugMenuItem.Name = "DebugMenuItem"
        Me.DebugMenuItem.Size = New System.Drawing.Size(50, 20)
        Me.DebugMenuItem.Text = "Debug"
        '
        'SetTimeSignatureMenuItem
        '
        Me.SetTimeSignatureMenuItem.Name = "SetTimeSignatureMenuItem"
        Me.SetTimeSignatureMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.SetTimeSignatureMenuItem.Text = "Set Time signature"
        '
        'SetTempoMenuItem
        '
        Me.SetTempoMenuItem.Name = "SetTempoMenuItem"
        Me.SetTempoMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.SetTempoMenuItem.Text = "Set tempo"
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuConfiguration, Me.mnuAudioInput})
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(56, 20)
        Me.mnuOptions.Text = "Options"
        '
        'mnuConfiguration
        '
        Me.mnuConfiguration.Image = My.Resources.Resources.mnuSetup
        Me.mnuConfiguration.Name = "mnuConfiguration"
        Me.mnuConfiguration.Size = New System.Drawing.Size(150, 22)
        Me.mnuConfiguration.Text = "Configuration"
        '
        'mnuAudioInput
        '
        Me.mnuAudioInput.Image = My.Resources.Resources.MicIcon
        Me.mnuAudioInput.Name = "mnuAudioInput"
        Me.mnuAudioInput.Size = New System.Drawing.Size(150, 22)
        Me.mnuAudioInput.Text = "Audio Input"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelp, Me.mnuShortCuts, Me.mnuWebsite, Me.mnuBuy, Me.ToolStripMenuItem10, Me.mnuAbout})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'mnuHelp
        '
        Me.mnuHelp.Image = My.Resources.Resources.gnome_dialog_question
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.mnuHelp.Size = New System.Drawing.Size(131, 22)
        Me.mnuHelp.Text = "Help"
        '
        'mnuShortCuts
        '
        Me.mnuShortCuts.Name = "mnuShortCuts"
        Me.mnuShortCuts.Size = New System.Drawing.Size(131, 22)
        Me.mnuShortCuts.Text = "Shortcuts"
        '
        'mnuWebsite
        '
        Me.mnuWebsite.Image = My.Resources.Resources.earth_icon
        Me.mnuWebsite.Name = "mnuWebsite"
        Me.mnuWebsite.Size = New System.Drawing.Size(131, 22)
        Me.mnuWebsite.Text = "Website"
        '
        'mnuBuy
        '
        Me.mnuBuy.Name = "mnuBuy"
        Me.mnuBuy.Size = New System.Drawing.Size(131, 22)
        Me.mnuBuy.Text = "Buy..."
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(128, 6)
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(131, 22)
        Me.mnuAbout.Text = "About"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TabControl1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 219)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(956, 236)
        Me.Panel1.TabIndex = 5
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageChannel)
        Me.TabControl1.Controls.Add(Me.TabPageMusic)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(956, 236)
        Me.TabControl1.TabIndex = 0
        '
        'TabPageChannel
        '
        Me.TabPageChannel.Controls.Add(Me.Panel_ChannelPropertes)
        Me.TabPageChannel.Location = New System.Drawing.Point(4, 22)
        Me.TabPageChannel.Name = "TabPageChannel"
        Me.TabPageChannel.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageChannel.Size = New System.Drawing.Size(948, 210)
        Me.TabPageChannel.TabIndex = 0
        Me.TabPageChannel.Text = "Channel"
        Me.TabPageChannel.UseVisualStyleBackColor = True
        '
        'Panel_ChannelPropertes
        '
        Me.Panel_ChannelPropertes.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Panel_ChannelPropertes.Controls.Add(Me.PanelEQButtons)
        Me.Panel_ChannelPropertes.Controls.Add(Me.btnRecReady)
        Me.Panel_ChannelPropertes.Controls.Add(Me.lblEQ)
        Me.Panel_ChannelPropertes.Controls.Add(Me.TabControl2)
        Me.Panel_ChannelPropertes.Controls.Add(Me.GroupBox1)
        Me.Panel_ChannelPropertes.Controls.Add(Me.Label4)
        Me.Panel_ChannelPropertes.Controls.Add(Me.PictureBox2)
        Me.Panel_ChannelPropertes.Controls.Add(Me.Label5)
        Me.Panel_ChannelPropertes.Controls.Add(Me.PictureBox1)
        Me.Panel_ChannelPropertes.Controls.Add(Me.btnSolo)
        Me.Panel_ChannelPropertes.Controls.Add(Me.btnMute)
        Me.Panel_ChannelPropertes.Controls.Add(Me.lblChannelName)
        Me.Panel_ChannelPropertes.Controls.Add(Me.lblVolumeValue)
        Me.Panel_ChannelPropertes.Controls.Add(Me.CtrlVolume)
        Me.Panel_ChannelPropertes.Controls.Add(Me.Label2)
        Me.Panel_ChannelPropertes.Controls.Add(Me.TrkBarPan)
        Me.Panel_ChannelPropertes.Location = New System.Drawing.Point(9, 6)
        Me.Panel_ChannelPropertes.Name = "Panel_ChannelPropertes"
        Me.Panel_ChannelPropertes.Size = New System.Drawing.Size(936, 316)
        Me.Panel_ChannelPropertes.TabIndex = 9
        '
        'PanelEQButtons
        '
        Me.PanelEQButtons.Controls.Add(Me.EQButton7)
        Me.PanelEQButtons.Controls.Add(Me.EQButton6)
        Me.PanelEQButtons.Controls.Add(Me.EQButton5)
        Me.PanelEQButtons.Controls.Add(Me.EQButton4)
        Me.PanelEQButtons.Controls.Add(Me.EQButton3)
        Me.PanelEQButtons.Controls.Add(Me.EQButton2)
        Me.PanelEQButtons.Controls.Add(Me.EQButton1)
        Me.PanelEQButtons.Location = New System.Drawing.Point(823, 24)
        Me.PanelEQButtons.Name = "PanelEQButtons"
        Me.PanelEQButtons.Size = New System.Drawing.Size(132, 166)
        Me.PanelEQButtons.TabIndex = 30
        '
        'EQButton7
        '
        Me.EQButton7.AutoSize = True
        Me.EQButton7.Location = New System.Drawing.Point(7, 138)
        Me.EQButton7.Name = "EQButton7"
        Me.EQButton7.Size = New System.Drawing.Size(60, 17)
        Me.EQButton7.TabIndex = 28
        Me.EQButton7.Tag = ":custom:"
        Me.EQButton7.Text = "Custom"
        Me.EQButton7.UseVisualStyleBackColor = True
        '
        'EQButton6
        '
        Me.EQButton6.AutoSize = True
        Me.EQButton6.Location = New System.Drawing.Point(7, 116)
        Me.EQButton6.Name = "EQButton6"
        Me.EQButton6.Size = New System.Drawing.Size(99, 17)
        Me.EQButton6.TabIndex = 28
        Me.EQButton6.Tag = "Voice - More Definition.preset"
        Me.EQButton6.Text = "Voice Definition"
        Me.EQButton6.UseVisualStyleBackColor = True
        '
        'EQButton5
        '
        Me.EQButton5.AutoSize = True
        Me.EQButton5.Location = New System.Drawing.Point(7, 94)
        Me.EQButton5.Name = "EQButton5"
        Me.EQButton5.Size = New System.Drawing.Size(100, 17)
        Me.EQButton5.TabIndex = 28
        Me.EQButton5.Tag = "Voice - Presence.preset"
        Me.EQButton5.Text = "Voice Presence"
        Me.EQButton5.UseVisualStyleBackColor = True
        '
        'EQButton4
        '
        Me.EQButton4.AutoSize = True
        Me.EQButton4.Location = New System.Drawing.Point(7, 71)
        Me.EQButton4.Name = "EQButton4"
        Me.EQButton4.Size = New System.Drawing.Size(71, 17)
        Me.EQButton4.TabIndex = 28
        Me.EQButton4.Tag = "Music - Loudness.preset"
        Me.EQButton4.Text = "Loudness"
        Me.EQButton4.UseVisualStyleBackColor = True
        '
        'EQButton3
        '
        Me.EQButton3.AutoSize = True
        Me.EQButton3.Location = New System.Drawing.Point(7, 48)
        Me.EQButton3.Name = "EQButton3"
        Me.EQButton3.Size = New System.Drawing.Size(82, 17)
        Me.EQButton3.TabIndex = 28
        Me.EQButton3.Tag = "Music - More Treble.preset"
        Me.EQButton3.Text = "More Treble"
        Me.EQButton3.UseVisualStyleBackColor = True
        '
        'EQButton2
        '
        Me.EQButton2.AutoSize = True
        Me.EQButton2.Location = New System.Drawing.Point(7, 25)
        Me.EQButton2.Name = "EQButton2"
        Me.EQButton2.Size = New System.Drawing.Size(75, 17)
        Me.EQButton2.TabIndex = 28
        Me.EQButton2.Tag = "Music - More bass.preset"
        Me.EQButton2.Text = "More Bass"
        Me.EQButton2.UseVisualStyleBackColor = True
        '
        'EQButton1
        '
        Me.EQButton1.AutoSize = True
        Me.EQButton1.Checked = True
        Me.EQButton1.Location = New System.Drawing.Point(7, 2)
        Me.EQButton1.Name = "EQButton1"
        Me.EQButton1.Size = New System.Drawing.Size(51, 17)
        Me.EQButton1.TabIndex = 28
        Me.EQButton1.TabStop = True
        Me.EQButton1.Text = "None"
        Me.EQButton1.UseVisualStyleBackColor = True
        '
        'btnRecReady
        '
        Me.btnRecReady.Image = My.Resources.Resources.rec2
        Me.btnRecReady.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRecReady.Location = New System.Drawing.Point(326, 6)
        Me.btnRecReady.Name = "btnRecReady"
        Me.btnRecReady.Size = New System.Drawing.Size(96, 27)
        Me.btnRecReady.TabIndex = 29
        Me.btnRecReady.Text = "Record Ready"
        Me.btnRecReady.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnRecReady.UseVisualStyleBackColor = True
        '
        'lblEQ
        '
        Me.lblEQ.AutoSize = True
        Me.lblEQ.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEQ.Location = New System.Drawing.Point(824, 8)
        Me.lblEQ.Name = "lblEQ"
        Me.lblEQ.Size = New System.Drawing.Size(23, 15)
        Me.lblEQ.TabIndex = 27
        Me.lblEQ.Text = "EQ"
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage1)
        Me.TabControl2.Controls.Add(Me.TabPage2)
        Me.TabControl2.Location = New System.Drawing.Point(511, 4)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(307, 194)
        Me.TabControl2.TabIndex = 26
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.PanelEamEffects)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(299, 168)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Effects"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'PanelEamEffects
        '
        Me.PanelEamEffects.AutoScroll = True
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel6)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel5)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel4)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel3)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel2)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel1)
        Me.PanelEamEffects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelEamEffects.Location = New System.Drawing.Point(3, 3)
        Me.PanelEamEffects.Name = "PanelEamEffects"
        Me.PanelEamEffects.Size = New System.Drawing.Size(293, 162)
        Me.PanelEamEffects.TabIndex = 0
        '
        'GfEffectPanel6
        '
        Me.GfEffectPanel6.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(218, Byte), Integer), CType(CType(165, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.GfEffectPanel6.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GfEffectPanel6.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GfEffectPanel6.buttonsBackColor = System.Drawing.Color.Yellow
        Me.GfEffectPanel6.ButtonsColor = System.Drawing.Color.MidnightBlue
        Me.GfEffectPanel6.Description = "Distorts the signal"
        Me.GfEffectPanel6.Location = New System.Drawing.Point(4, 342)
        Me.GfEffectPanel6.Name = "GfEffectPanel6"
        Me.GfEffectPanel6.SelectedButtonIndex = -1
        Me.GfEffectPanel6.Size = New System.Drawing.Size(269, 51)
        Me.GfEffectPanel6.TabIndex = 3
        Me.GfEffectPanel6.Tag = "Saturation FX"
        Me.GfEffectPanel6.Title = "Distortion"
        '
        'GfEffectPanel5
        '
        Me.GfEffectPanel5.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(123, Byte), Integer), CType(CType(104, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.GfEffectPanel5.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GfEffectPanel5.BorderColor = System.Drawing.Color.DarkSlateBlue
        Me.GfEffectPanel5.buttonsBackColor = System.Drawing.Color.Yellow
        Me.GfEffectPanel5.ButtonsColor = System.Drawing.Color.MidnightBlue
        Me.GfEffectPanel5.Description = "Synthetic sound, mostly for music or " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "instrumental tracks"
        Me.GfEffectPanel5.Location = New System.Drawing.Point(4, 273)
        Me.GfEffectPanel5.Name = "GfEffectPanel5"
        Me.GfEffectPanel5.SelectedButtonIndex = -1
        Me.GfEffectPanel5.Size = New System.Drawing.Size(269, 63)
        Me.GfEffectPanel5.TabIndex = 2
        Me.GfEffectPanel5.Tag = "flanger"
        Me.GfEffectPanel5.Title = "Flanger"
        '
        'GfEffectPanel4
        '
        Me.GfEffectPanel4.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.GfEffectPanel4.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GfEffectPanel4.BorderColor = System.Drawing.Color.IndianRed
        Me.GfEffectPanel4.buttonsBackColor = System.Drawing.Color.Yellow
        Me.GfEffectPanel4.ButtonsColor = System.Drawing.Color.MidnightBlue
        Me.GfEffectPanel4.Description = "Gives the impression that there’s " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "more than source (voice/instrument)"
        Me.GfEffectPanel4.Location = New System.Drawing.Point(3, 204)
        Me.GfEffectPanel4.Name = "GfEffectPanel4"
        Me.GfEffectPanel4.SelectedButtonIndex = -1
        Me.GfEffectPanel4.Size = New System.Drawing.Size(269, 63)
        Me.GfEffectPanel4.TabIndex = 1
        Me.GfEffectPanel4.Tag = "chorus"
        Me.GfEffectPanel4.Title = "Chorus"
        '
        'GfEffectPanel3
        '
        Me.GfEffectPanel3.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(191, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GfEffectPanel3.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GfEffectPanel3.BorderColor = System.Drawing.Color.DarkCyan
        Me.GfEffectPanel3.buttonsBackColor = System.Drawing.Color.Yellow
        Me.GfEffectPanel3.ButtonsColor = System.Drawing.Color.MidnightBlue
        Me.GfEffectPanel3.Description = "Echo/Delay effect"
        Me.GfEffectPanel3.Location = New System.Drawing.Point(4, 145)
        Me.GfEffectPanel3.Name = "GfEffectPanel3"
        Me.GfEffectPanel3.SelectedButtonIndex = -1
        Me.GfEffectPanel3.Size = New System.Drawing.Size(269, 53)
        Me.GfEffectPanel3.TabIndex = 0
        Me.GfEffectPanel3.Tag = "delay"
        Me.GfEffectPanel3.Title = "Echo"
        '
        'GfEffectPanel2
        '
        Me.GfEffectPanel2.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(143, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.GfEffectPanel2.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GfEffectPanel2.BorderColor = System.Drawing.Color.ForestGreen
        Me.GfEffectPanel2.buttonsBackColor = System.Drawing.Color.Yellow
        Me.GfEffectPanel2.ButtonsColor = System.Drawing.Color.MidnightBlue
        Me.GfEffectPanel2.Description = "Gives the impression that the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "source is inside a big room."
        Me.GfEffectPanel2.Location = New System.Drawing.Point(4, 74)
        Me.GfEffectPanel2.Name = "GfEffectPanel2"
        Me.GfEffectPanel2.SelectedButtonIndex = -1
        Me.GfEffectPanel2.Size = New System.Drawing.Size(269, 65)
        Me.GfEffectPanel2.TabIndex = 0
        Me.GfEffectPanel2.Tag = "reverb"
        Me.GfEffectPanel2.Title = "Reverb"
        '
        'GfEffectPanel1
        '
        Me.GfEffectPanel1.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GfEffectPanel1.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.GfEffectPanel1.BorderColor = System.Drawing.Color.SteelBlue
        Me.GfEffectPanel1.buttonsBackColor = System.Drawing.Color.Yellow
        Me.GfEffectPanel1.ButtonsColor = System.Drawing.Color.Navy
        Me.GfEffectPanel1.Description = "Maintains a constant volume." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Useful for voice/vocal tracks." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.GfEffectPanel1.Location = New System.Drawing.Point(4, 3)
        Me.GfEffectPanel1.Name = "GfEffectPanel1"
        Me.GfEffectPanel1.SelectedButtonIndex = -1
        Me.GfEffectPanel1.Size = New System.Drawing.Size(269, 65)
        Me.GfEffectPanel1.TabIndex = 0
        Me.GfEffectPanel1.Tag = "compressor"
        Me.GfEffectPanel1.Title = "Compressor"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.fxViewActive)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.FxTreeView)
        Me.TabPage2.Controls.Add(Me.lblLocked)
        Me.TabPage2.Controls.Add(Me.btnSaveEffects)
        Me.TabPage2.Controls.Add(Me.btnLockFX)
        Me.TabPage2.Controls.Add(Me.fxCheck)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(299, 168)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Templates"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(15, 127)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(153, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Double click to load a template"
        '
        'fxViewActive
        '
        Me.fxViewActive.AutoSize = True
        Me.fxViewActive.Location = New System.Drawing.Point(93, 14)
        Me.fxViewActive.Name = "fxViewActive"
        Me.fxViewActive.Size = New System.Drawing.Size(63, 13)
        Me.fxViewActive.TabIndex = 21
        Me.fxViewActive.TabStop = True
        Me.fxViewActive.Text = "View Active"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Effects"
        '
        'FxTreeView
        '
        Me.FxTreeView.HideSelection = False
        Me.FxTreeView.ImageIndex = 0
        Me.FxTreeView.ImageList = Me.ImageList1
        Me.FxTreeView.Location = New System.Drawing.Point(18, 31)
        Me.FxTreeView.Name = "FxTreeView"
        Me.FxTreeView.SelectedImageIndex = 0
        Me.FxTreeView.Size = New System.Drawing.Size(248, 85)
        Me.FxTreeView.TabIndex = 14
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "folderClosed.png")
        Me.ImageList1.Images.SetKeyName(1, "folderOpen.png")
        Me.ImageList1.Images.SetKeyName(2, "SmallCircle.png")
        Me.ImageList1.Images.SetKeyName(3, "GreenCircle.png")
        '
        'lblLocked
        '
        Me.lblLocked.AutoSize = True
        Me.lblLocked.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblLocked.Location = New System.Drawing.Point(48, 142)
        Me.lblLocked.Name = "lblLocked"
        Me.lblLocked.Size = New System.Drawing.Size(43, 13)
        Me.lblLocked.TabIndex = 17
        Me.lblLocked.Text = "Locked"
        Me.lblLocked.Visible = False
        '
        'btnSaveEffects
        '
        Me.btnSaveEffects.Image = My.Resources.Resources.Save
        Me.btnSaveEffects.Location = New System.Drawing.Point(242, 122)
        Me.btnSaveEffects.Name = "btnSaveEffects"
        Me.btnSaveEffects.Size = New System.Drawing.Size(24, 24)
        Me.btnSaveEffects.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.btnSaveEffects, "Save channel effects")
        Me.btnSaveEffects.UseVisualStyleBackColor = True
        '
        'btnLockFX
        '
        Me.btnLockFX.Image = My.Resources.Resources.Lock_Grey
        Me.btnLockFX.Location = New System.Drawing.Point(18, 136)
        Me.btnLockFX.Name = "btnLockFX"
        Me.btnLockFX.Size = New System.Drawing.Size(24, 24)
        Me.btnLockFX.TabIndex = 16
        Me.ToolTip1.SetToolTip(Me.btnLockFX, "Lock current effect. This prevents accidental changes")
        Me.btnLockFX.UseVisualStyleBackColor = True
        Me.btnLockFX.Visible = False
        '
        'fxCheck
        '
        Me.fxCheck.Image = CType(resources.GetObject("fxCheck.Image"), System.Drawing.Image)
        Me.fxCheck.Location = New System.Drawing.Point(61, 9)
        Me.fxCheck.Name = "fxCheck"
        Me.fxCheck.Size = New System.Drawing.Size(26, 18)
        Me.fxCheck.TabIndex = 20
        Me.fxCheck.TabStop = False
        Me.fxCheck.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.NoiseGateButton5)
        Me.GroupBox1.Controls.Add(Me.NoiseGateButton4)
        Me.GroupBox1.Controls.Add(Me.NoiseGateButton3)
        Me.GroupBox1.Controls.Add(Me.NoiseGateButton2)
        Me.GroupBox1.Controls.Add(Me.NoiseGateButton1)
        Me.GroupBox1.Controls.Add(Me.lblNoiseGate)
        Me.GroupBox1.Controls.Add(Me.lblVoiceRemoval)
        Me.GroupBox1.Controls.Add(Me.TrkBarVoiceRemoval)
        Me.GroupBox1.Location = New System.Drawing.Point(273, 56)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(233, 140)
        Me.GroupBox1.TabIndex = 25
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Tools"
        '
        'NoiseGateButton5
        '
        Me.NoiseGateButton5.AutoSize = True
        Me.NoiseGateButton5.Location = New System.Drawing.Point(81, 117)
        Me.NoiseGateButton5.Name = "NoiseGateButton5"
        Me.NoiseGateButton5.Size = New System.Drawing.Size(60, 17)
        Me.NoiseGateButton5.TabIndex = 20
        Me.NoiseGateButton5.TabStop = True
        Me.NoiseGateButton5.Tag = ":custom:"
        Me.NoiseGateButton5.Text = "Custom"
        Me.NoiseGateButton5.UseVisualStyleBackColor = True
        '
        'NoiseGateButton4
        '
        Me.NoiseGateButton4.AutoSize = True
        Me.NoiseGateButton4.Location = New System.Drawing.Point(180, 95)
        Me.NoiseGateButton4.Name = "NoiseGateButton4"
        Me.NoiseGateButton4.Size = New System.Drawing.Size(47, 17)
        Me.NoiseGateButton4.TabIndex = 20
        Me.NoiseGateButton4.TabStop = True
        Me.NoiseGateButton4.Tag = "3.preset"
        Me.NoiseGateButton4.Text = "High"
        Me.NoiseGateButton4.UseVisualStyleBackColor = True
        '
        'NoiseGateButton3
        '
        Me.NoiseGateButton3.AutoSize = True
        Me.NoiseGateButton3.Location = New System.Drawing.Point(130, 95)
        Me.NoiseGateButton3.Name = "NoiseGateButton3"
        Me.NoiseGateButton3.Size = New System.Drawing.Size(46, 17)
        Me.NoiseGateButton3.TabIndex = 20
        Me.NoiseGateButton3.TabStop = True
        Me.NoiseGateButton3.Tag = "2.preset"
        Me.NoiseGateButton3.Text = "Med"
        Me.NoiseGateButton3.UseVisualStyleBackColor = True
        '
        'NoiseGateButton2
        '
        Me.NoiseGateButton2.AutoSize = True
        Me.NoiseGateButton2.Location = New System.Drawing.Point(81, 95)
        Me.NoiseGateButton2.Name = "NoiseGateButton2"
        Me.NoiseGateButton2.Size = New System.Drawing.Size(45, 17)
        Me.NoiseGateButton2.TabIndex = 20
        Me.NoiseGateButton2.TabStop = True
        Me.NoiseGateButton2.Tag = "1.preset"
        Me.NoiseGateButton2.Text = "Low"
        Me.NoiseGateButton2.UseVisualStyleBackColor = True
        '
        'NoiseGateButton1
        '
        Me.NoiseGateButton1.AutoSize = True
        Me.NoiseGateButton1.Location = New System.Drawing.Point(81, 76)
        Me.NoiseGateButton1.Name = "NoiseGateButton1"
        Me.NoiseGateButton1.Size = New System.Drawing.Size(51, 17)
        Me.NoiseGateButton1.TabIndex = 20
        Me.NoiseGateButton1.TabStop = True
        Me.NoiseGateButton1.Text = "None"
        Me.NoiseGateButton1.UseVisualStyleBackColor = True
        '
        'lblNoiseGate
        '
        Me.lblNoiseGate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblNoiseGate.Location = New System.Drawing.Point(14, 95)
        Me.lblNoiseGate.Name = "lblNoiseGate"
        Me.lblNoiseGate.Size = New System.Drawing.Size(61, 19)
        Me.lblNoiseGate.TabIndex = 19
        Me.lblNoiseGate.Text = "Noise Gate"
        Me.ToolTip2.SetToolTip(Me.lblNoiseGate, "Reduce background noise on quiet parts")
        '
        'lblVoiceRemoval
        '
        Me.lblVoiceRemoval.Location = New System.Drawing.Point(14, 35)
        Me.lblVoiceRemoval.Name = "lblVoiceRemoval"
        Me.lblVoiceRemoval.Size = New System.Drawing.Size(93, 18)
        Me.lblVoiceRemoval.TabIndex = 19
        Me.lblVoiceRemoval.Text = "Voice Removal"
        Me.ToolTip2.SetToolTip(Me.lblVoiceRemoval, "Removes the vocals from a music channel.")
        '
        'TrkBarVoiceRemoval
        '
        Me.TrkBarVoiceRemoval.LargeChange = 10
        Me.TrkBarVoiceRemoval.Location = New System.Drawing.Point(100, 25)
        Me.TrkBarVoiceRemoval.Maximum = 100
        Me.TrkBarVoiceRemoval.Name = "TrkBarVoiceRemoval"
        Me.TrkBarVoiceRemoval.Size = New System.Drawing.Size(124, 45)
        Me.TrkBarVoiceRemoval.SmallChange = 2
        Me.TrkBarVoiceRemoval.TabIndex = 18
        Me.TrkBarVoiceRemoval.TickFrequency = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(59, 120)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(25, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Left"
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox2.Image = My.Resources.Resources.SpeakerLeft
        Me.PictureBox2.Location = New System.Drawing.Point(62, 77)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(25, 38)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 23
        Me.PictureBox2.TabStop = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(185, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(32, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Right"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = My.Resources.Resources.SpeakerRight
        Me.PictureBox1.Location = New System.Drawing.Point(188, 77)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(25, 38)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 22
        Me.PictureBox1.TabStop = False
        '
        'btnSolo
        '
        Me.btnSolo.Location = New System.Drawing.Point(273, 6)
        Me.btnSolo.Name = "btnSolo"
        Me.btnSolo.Size = New System.Drawing.Size(47, 27)
        Me.btnSolo.TabIndex = 2
        Me.btnSolo.Text = "Solo"
        Me.btnSolo.UseVisualStyleBackColor = True
        '
        'btnMute
        '
        Me.btnMute.Location = New System.Drawing.Point(217, 6)
        Me.btnMute.Name = "btnMute"
        Me.btnMute.Size = New System.Drawing.Size(53, 27)
        Me.btnMute.TabIndex = 2
        Me.btnMute.Text = "Mute"
        Me.btnMute.UseVisualStyleBackColor = True
        '
        'lblChannelName
        '
        Me.lblChannelName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblChannelName.Location = New System.Drawing.Point(61, 6)
        Me.lblChannelName.Name = "lblChannelName"
        Me.lblChannelName.Size = New System.Drawing.Size(138, 36)
        Me.lblChannelName.TabIndex = 0
        Me.lblChannelName.Text = "Channel 1"
        '
        'lblVolumeValue
        '
        Me.lblVolumeValue.Location = New System.Drawing.Point(7, 184)
        Me.lblVolumeValue.Name = "lblVolumeValue"
        Me.lblVolumeValue.Size = New System.Drawing.Size(81, 17)
        Me.lblVolumeValue.TabIndex = 13
        Me.lblVolumeValue.Text = "6 dB"
        Me.ToolTip1.SetToolTip(Me.lblVolumeValue, "Volume")
        '
        'CtrlVolume
        '
        Me.CtrlVolume.BorderColor = System.Drawing.Color.DarkGreen
        Me.CtrlVolume.Location = New System.Drawing.Point(3, 6)
        Me.CtrlVolume.Maximum = 6
        Me.CtrlVolume.Minimum = -60
        Me.CtrlVolume.Name = "CtrlVolume"
        Me.CtrlVolume.Size = New System.Drawing.Size(45, 173)
        Me.CtrlVolume.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.CtrlVolume, "Volume")
        Me.CtrlVolume.Value = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(119, 115)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Center"
        '
        'TrkBarPan
        '
        Me.TrkBarPan.Location = New System.Drawing.Point(68, 136)
        Me.TrkBarPan.Maximum = 200
        Me.TrkBarPan.Name = "TrkBarPan"
        Me.TrkBarPan.Size = New System.Drawing.Size(139, 45)
        Me.TrkBarPan.TabIndex = 4
        Me.TrkBarPan.TickFrequency = 10
        Me.TrkBarPan.Value = 100
        '
        'TabPageMusic
        '
        Me.TabPageMusic.Controls.Add(Me.btnChnTAB_AddMusicFile)
        Me.TabPageMusic.Controls.Add(Me.MusicEventsView1)
        Me.TabPageMusic.Location = New System.Drawing.Point(4, 22)
        Me.TabPageMusic.Name = "TabPageMusic"
        Me.TabPageMusic.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageMusic.Size = New System.Drawing.Size(948, 210)
        Me.TabPageMusic.TabIndex = 1
        Me.TabPageMusic.Text = "Music"
        Me.TabPageMusic.UseVisualStyleBackColor = True
        '
        'btnChnTAB_AddMusicFile
        '
        Me.btnChnTAB_AddMusicFile.Image = My.Resources.Resources.Open16
        Me.btnChnTAB_AddMusicFile.Location = New System.Drawing.Point(3, 178)
        Me.btnChnTAB_AddMusicFile.Name = "btnChnTAB_AddMusicFile"
        Me.btnChnTAB_AddMusicFile.Size = New System.Drawing.Size(101, 29)
        Me.btnChnTAB_AddMusicFile.TabIndex = 3
        Me.btnChnTAB_AddMusicFile.Text = "Add music file"
        Me.btnChnTAB_AddMusicFile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnChnTAB_AddMusicFile.UseVisualStyleBackColor = True
        '
        'MusicEventsView1
        '
        Me.MusicEventsView1.AllowColumnReorder = True
        Me.MusicEventsView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnTime, Me.ColumnTitle})
        Me.MusicEventsView1.FullRowSelect = True
        Me.MusicEventsView1.HideSelection = False
        Me.MusicEventsView1.Location = New System.Drawing.Point(3, 3)
        Me.MusicEventsView1.MultiSelect = False
        Me.MusicEventsView1.Name = "MusicEventsView1"
        Me.MusicEventsView1.Size = New System.Drawing.Size(422, 143)
        Me.MusicEventsView1.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.MusicEventsView1, "- Click to select" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "- Double click to jump to event")
        Me.MusicEventsView1.UseCompatibleStateImageBehavior = False
        Me.MusicEventsView1.View = System.Windows.Forms.View.Details
        '
        'ColumnTime
        '
        Me.ColumnTime.Text = "Time"
        Me.ColumnTime.Width = 85
        '
        'ColumnTitle
        '
        Me.ColumnTitle.Text = "Title"
        Me.ColumnTitle.Width = 200
        '
        'frmThreadTimer
        '
        Me.frmThreadTimer.Enabled = True
        Me.frmThreadTimer.Interval = 10
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "*.eamixer"
        Me.OpenFileDialog1.Title = "Open project"
        '
        'ExportDialog
        '
        Me.ExportDialog.DefaultExt = "*.wav"
        Me.ExportDialog.Filter = "WAVE file|*.wav|Windows media audio file|*.wma"
        Me.ExportDialog.Title = "Export to..."
        '
        'fxContextMenu
        '
        Me.fxContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FxViewMenuToolStripMenuItem, Me.ToolStripMenuItem9})
        Me.fxContextMenu.Name = "ContextMenuStrip1"
        Me.fxContextMenu.ShowImageMargin = False
        Me.fxContextMenu.Size = New System.Drawing.Size(128, 48)
        '
        'FxViewMenuToolStripMenuItem
        '
        Me.FxViewMenuToolStripMenuItem.Name = "FxViewMenuToolStripMenuItem"
        Me.FxViewMenuToolStripMenuItem.Size = New System.Drawing.Size(127, 22)
        Me.FxViewMenuToolStripMenuItem.Text = "fxViewMenu"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(127, 22)
        Me.ToolStripMenuItem9.Text = "fxViewMenu 2"
        '
        'ToolTip2
        '
        Me.ToolTip2.IsBalloon = True
        Me.ToolTip2.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip2.ToolTipTitle = "Info"
        '
        'TimerRecReadyActive
        '
        Me.TimerRecReadyActive.Enabled = True
        Me.TimerRecReadyActive.Interval = 250
        '
        'frmMain
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(956, 455)
        Me.Controls.Add(Me.mainBar)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "Main"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.mainBar.ResumeLayout(False)
        Me.mainBar.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageChannel.ResumeLayout(False)
        Me.Panel_ChannelPropertes.ResumeLayout(False)
        Me.Panel_ChannelPropertes.PerformLayout()
        Me.PanelEQButtons.ResumeLayout(False)
        Me.PanelEQButtons.PerformLayout()
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.PanelEamEffects.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.fxCheck, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.TrkBarVoiceRemoval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrkBarPan, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageMusic.ResumeLayout(False)
        Me.fxContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
