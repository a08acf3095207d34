' Declares the main window's controls and the references it keeps, including radio buttons, effect
' panels, toolbar buttons, menu items and a timer, as WithEvents fields so handlers can attach
' through Handles clauses. It also holds the project, track editor, playback cursor, splash and
' channel-event references. Dispose releases the designer component container and then always runs
' the base form's disposal.
Imports AudioEngine
Imports System.Threading
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base disposal still runs if disposing the component
        ' container throws.
        Try
            ' The container is disposed only on an explicit Dispose call, where disposing is True.
            ' On a finalizer call, or when no container was created and components is Nothing,
            ' this step is skipped.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Form disposal runs last, after the container this class owns has been
            ' released.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents, assigning a new control to one of these fields moves its Handles-bound
    ''' handlers to the new control, and assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents EQButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents EQButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents EQButton7 As System.Windows.Forms.RadioButton
    Friend WithEvents PanelEamEffects As System.Windows.Forms.Panel
    ''' <summary>
    ''' These six panels use the GFEffectPanel type from the Main namespace rather than a standard
    ''' WinForms control.
    ''' </summary>
    Friend WithEvents GfEffectPanel1 As Main.GFEffectPanel
    Friend WithEvents GfEffectPanel2 As Main.GFEffectPanel
    Friend WithEvents GfEffectPanel3 As Main.GFEffectPanel
    Friend WithEvents GfEffectPanel4 As Main.GFEffectPanel
    Friend WithEvents GfEffectPanel6 As Main.GFEffectPanel
    Friend WithEvents GfEffectPanel5 As Main.GFEffectPanel
    Friend WithEvents btnRecReady As System.Windows.Forms.Button
    ''' <summary>
    ''' This Windows Forms timer raises Tick on the UI thread, so its handlers can touch the
    ''' controls directly.
    ''' </summary>
    Friend WithEvents TimerRecReadyActive As System.Windows.Forms.Timer
    Friend WithEvents EQButton6 As System.Windows.Forms.RadioButton
    Friend WithEvents PanelEQButtons As System.Windows.Forms.Panel
    Friend WithEvents NoiseGateButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents NoiseGateButton5 As System.Windows.Forms.RadioButton
    Friend WithEvents NoiseGateButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents NoiseGateButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents NoiseGateButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents mnuAudioInput As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnSplit As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnClipGain As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBuy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShortCuts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRemoveVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVideoVIew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVideoView_Snapshotbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVideoView_Video As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectFromTo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLoadMidiTest As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuViewCurrentVstI As System.Windows.Forms.ToolStripMenuItem

    'Splash
    Private frmSplash As Form
    ''' <summary>
    ''' The splash window is stored twice: once as a plain Form and once through the splashInterface
    ''' type.
    ''' </summary>
    Private iSplash As splashInterface

#Region "General Code"

    ''' <summary>
    ''' Because this field is public and WithEvents, any code that assigns a different ProjectClass
    ''' moves this form's Project event handlers to that instance.
    ''' </summary>
    Public WithEvents Project As ProjectClass
    Public WithEvents TrackEditor As frmTrackEditor
    Public WithEvents PlaybackCursor As PlaybackCursor



    'Window Forms
    Private WithEvents frmVSTInst As frmVSTinstruments


    'Keydown
    Private PrevKeyDown As Integer

#End Region

#Region "FX"
    'Fx

#End Region

#Region "Events"
    'Project ChannelEvents
    Private WithEvents ProjectChannelEvents As Project_ChannelEventsHandler

#End Region

#Region "Channel Property"

#End Region


End Class
