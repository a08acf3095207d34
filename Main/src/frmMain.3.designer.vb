Imports System.Windows.Forms

Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnBack As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnForward As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnGoToEnd As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents timerSelectionScroll As System.Windows.Forms.Timer
    Friend WithEvents btnChnTAB_AddMusicFile As System.Windows.Forms.Button
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DebugMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetTimeSignatureMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetTempoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRecord As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents OverlapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PunchInToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PunchInwithMuteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblVoiceRemoval As System.Windows.Forms.Label
    Friend WithEvents TrkBarVoiceRemoval As System.Windows.Forms.TrackBar
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnAlign As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuAlign1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAlign2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAlign3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPasteAt As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnClearMute As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnClearSolo As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRecent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Item1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuConfiguration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fxCheck As System.Windows.Forms.PictureBox
    Friend WithEvents fxViewActive As System.Windows.Forms.LinkLabel
    Friend WithEvents fxContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents FxViewMenuToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWebsite As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CrashTestButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuProjectTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCleanUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnVolume As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents lblNoiseGate As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lblEQ As System.Windows.Forms.Label
    Friend WithEvents EQButton5 As System.Windows.Forms.RadioButton
    Friend WithEvents EQButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents EQButton3 As System.Windows.Forms.RadioButton

End Class
