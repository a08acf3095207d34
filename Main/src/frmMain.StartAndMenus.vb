' Starts the program, creates and loads projects, and handles most of the main window's menus. On
' first show the window loads settings, scans effects and starts the audio engine. It then either
' loads a project file named on the command line or shows the start menu, passing along an audio
' file if one was given. CreateNewProject and LoadProject both release the current Project and
' track editor, then build new ones. Each binds the project's cursor and channel events to this
' form, activates the project, refreshes tabs and menus, and raises ChannelAdded for every
' channel. Cursor positions reach the label through frmThreadTimer.Tag, which the timer tick reads
' and then clears.
Option Explicit On
Imports AudioEngine
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised at the start of FormClosing and put back to False when the user cancels the
    ''' save-changes dialog.
    ''' </summary>
    Public FormIsClosing As Boolean = False
    Private FxMenuItems As New List(Of FxMenuItemInfo)
    ''' <summary>
    ''' -1 means no channel is selected; both project paths reset it together with
    ''' UpdateChannelTab(-1).
    ''' </summary>
    Private SelectedChannelID As Long = -1
    Private FxAllowSelect As Boolean = True
    Private AllowVolumeChange As Boolean = True
    Private AllowPanChange As Boolean = True

    ''' <summary>
    ''' Returns False only when SetProjectPath rejects the folder of FileName. By then the previous
    ''' project is already deactivated and released, and Project holds the new instance without a
    ''' path.
    ''' </summary>
    Public Function CreateNewProject(ByVal FileName As String, ByVal AddChannels As Boolean) As Boolean
        ' The old project is deactivated and detached from the editor before its reference is
        ' dropped.
        If Not Project Is Nothing Then
            Project.Deactivate()
            TrackEditor.Project = Nothing
            Project = Nothing
        End If
        If Not TrackEditor Is Nothing Then
            ' Dispose, not Close: Mono ignores Close while a modal window (the start menu) is open.
            TrackEditor.Dispose()
        End If
        Project = New ProjectClass()
        ' The folder and the name are stored apart. "C:\Songs\Demo\Demo.eamixer" gives the project
        ' path "C:\Songs\Demo" and FileName "Demo.eamixer".
        If Not Project.SetProjectPath(System.IO.Path.GetDirectoryName(FileName), True) Then Return False
        Project.FileName = System.IO.Path.GetFileName(FileName)

        TrackEditor.Close()
        TrackEditor = New frmTrackEditor()

        TrackEditor.Project = Project
        ' Points the form's channel-event field at the new project's handler, so channel events
        ' come from this project from now on.
        ProjectChannelEvents = Project.ChannelEventsHandler

        ' The editor is shown as a maximized MDI child of this window.
        If Not TrackEditor.Visible Then
            TrackEditor.MdiParent = Me
            TrackEditor.Show()
            TrackEditor.WindowState = FormWindowState.Maximized
        End If
        ' Cursor_PositionChanged is bound with Handles PlaybackCursor.PositionChanged. Assigning
        ' the new cursor here moves position updates to this project.
        Me.PlaybackCursor = Project.Cursor

        Dim FirstID As Long
        ' A blank project gets one audio track, one music track and a main channel. The old-format
        ' import passes False and adds its own channels.
        If AddChannels Then
            FirstID = Project.Edit.Track.AddNewAudioTrack()
            Project.Edit.Track.AddNewMusicTrack()
            Project.Edit.Track.AddNewMain()
        End If

        ' The project is activated only after its channels exist. The editor's controls are then
        ' built from them.
        Project.Activate()
        TrackEditor.UpdateChannelsControls()
        ' Changing Width by one pixel raises the editor's resize handling after the controls are
        ' rebuilt.
        TrackEditor.Width += 1

        SelectedChannelID = -1
        UpdateMusicTab()
        UpdateChannelTab(-1)
        UpdateChannelsMenu()

        UpdateRecordButtonToolTip()

        ' Every channel is announced after activation, so listeners see the whole channel list of
        ' the new project.
        For Each Ch As AudioChannel In Project.AudioChannels
            Project.ChannelEventsHandler.RaiseEvent_ChannelAdded(Ch.ID)
        Next

        CheckDefaultInput()
        Return True
    End Function

    ''' <summary>
    ''' Opens the input chooser only when the engine lists at least one ASIO input and no default
    ''' input is saved. The "newproject" sender makes the chooser show its extra label.
    ''' </summary>
    Private Sub CheckDefaultInput()
        If AudioEngine.AE.ASIOInputs.Count > 0 Then
            If GlobalSettings.Engine.DefaultInput = "" Then
                InputToolStripMenuItem_Click("newproject", Nothing)
            End If
        End If


    End Sub

    ''' <summary>
    ''' c runs from 0 to 10, so the automation gets 11 volume points at beats 1, 5, 9 … 41. Values
    ''' are random and rounded to two decimals, and points with even c are marked selected.
    ''' </summary>
    Private Sub test_AddAutoPoints(ByVal ChannelID As Long)
        Dim Ch As AudioChannel = Project.AudioChannel(ChannelID)
        Dim A As New AudioEngine.AutomationClass(Project.IDCounter, Project.IDCounter)
        A.AutomationType = AutomationClass.AutomationType_ENUM.Volume
        A.DestinationID = Project.ChannelsOrder(1)
        For c As Integer = 0 To 10
            Dim pt As AutomationClass.AutomationPointClass = New AutomationClass.AutomationPointClass
            With pt
                .BeatN = c * 4 + 1
                .ID = Project.IDCounter
                .Value = Math.Round(Rnd(), 2)
                .Selected = (c Mod 2 = 0)
            End With
            A.Points.Add(pt)
        Next
        Ch.Automation.Add(A)
    End Sub
    Private Sub testAddChannel(ByVal sender As Object, ByVal e As System.EventArgs)
        Project.Edit.Track.AddNewMain()
        Me.TrackEditor.UpdateChannelsControls()
    End Sub
    ''' <summary>
    ''' Each channel's event list is locked while its event is added and unlocked before the editor
    ''' redraws that channel.
    ''' </summary>
    Private Sub testAddEvents(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Evt As New WaveEventClass
        Evt.BeatPos = 0
        Evt.EndSampleMS = 6000
        Evt.FilePath = "D:\Mis Docs\Output\idea 19-master - no harsh.wav"
        Evt.Title = "Event 1"

        Dim Evt2 As New WaveEventClass
        Evt2.Gain = -3
        Evt2.BeatPos = 4
        Evt2.EndSampleMS = 16000
        Evt2.StartSampleMS = 3000
        Evt2.FadeIN_LengthBeats = 3
        Evt2.FadeOUT_LengthBeats = 3
        Evt2.FilePath = "D:\Mis Docs\Output\idea 19-master - no harsh.wav"
        Evt2.Title = "Event 1"

        Project.AudioChannels(0).AudioEngineEvents.LockEventList()
        Project.AudioChannels(1).AudioEngineEvents.LockEventList()

        Project.Edit.Events.AddAudioEvent(Project.AudioChannels(0).ID, Evt)
        Project.Edit.Events.AddAudioEvent(Project.AudioChannels(1).ID, Evt2)

        Project.AudioChannels(0).AudioEngineEvents.UnLockEventList()
        Project.AudioChannels(1).AudioEngineEvents.UnLockEventList()

        Me.TrackEditor.UpdateChannelEvents(Project.AudioChannels(0).ID)
        Me.TrackEditor.UpdateChannelEvents(Project.AudioChannels(1).ID)

    End Sub

    ''' <summary>
    ''' Leaves a "PositionChanged/&lt;time&gt;" message in frmThreadTimer.Tag instead of touching
    ''' controls; frmThreadTimer_Tick splits it at "/". Only the newest position between two ticks
    ''' is kept.
    ''' </summary>
    Private Sub Cursor_PositionChanged(ByVal NewPos As Double, ByVal PlayerChange As Boolean) Handles PlaybackCursor.PositionChanged
        frmThreadTimer.Tag = "PositionChanged/" & GetMinutesSecsCaption(NewPos, False, False)
    End Sub


    ''' <summary>
    ''' The splash is shown and DoEvents lets it paint before the long steps that follow. A failed
    ''' settings load only warns, and startup continues.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        frmSplash = New frmEAMSplash
        frmSplash.Show(Me)
        Application.DoEvents()
        iSplash = frmSplash
        iSplash.ChangeStatus("Loading settings")
        If GlobalSettings.LoadSettings() = False Then
            MsgBox("Error loading settings:" & GlobalSettings.ErrorString, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error")
        End If
        ' The volume button exists only in WDM mode, where the saved volume factor is applied to
        ' the driver at startup.
        If GlobalSettings.Engine.AudioMode = AudioEngine.AE.DriverMode_Enum.WDM Then
            btnVolume.Visible = True
            AudioEngine.AE_WDM.WDM_VolumeFactor = GlobalSettings.Engine.WDM.Volume
            UpdateVolumeButton()
        End If
        GlobalModule.SetupGlobalObjs()

        iSplash.ChangeStatus("Scanning effects")
        VSTManager.ScanVSTs()

        iSplash.ChangeStatus("Initializing audio")
        ' If the engine cannot start, the settings are reset to WDM with no default input and
        ' saved. End then stops the program, so the next start uses the default device.
        If AudioEngine.AE.Global_Init(Me.Handle) = False Then
            MsgBox(AudioEngine.AE.Global_Init_ERRORMSG, MsgBoxStyle.OkOnly, "Error")
            MsgBox("Audio device will be set to default. Please restart", MsgBoxStyle.Critical, "Error")
            GlobalSettings.Engine.AudioMode = AudioEngine.AE.DriverMode_Enum.WDM
            GlobalSettings.Engine.DefaultInput = ""
            GlobalSettings.SaveEngineSettings()
            End
        End If

        iSplash.ChangeStatus("Updating controls")
        ' Created here so that CreateNewProject and LoadProject always find an editor to dispose.
        TrackEditor = New frmTrackEditor()

        UpdateEffectsTreeView("")
        frmSplash.Close()

        CreateKeyboardHandler()



        Dim S As String
        Dim AudioFile As String
        ' The first existing ".eamixer" argument is loaded at once; Exit Sub skips the first-run
        ' prompt and the start menu. Otherwise the first existing audio file is kept for the start
        ' menu, and Exit Try leaves the loop at that file.
        If Environment.CommandLine.Count > 0 Then
            Try
                For Each S In Environment.GetCommandLineArgs
                    If LCase(System.IO.Path.GetExtension(S)) = ".eamixer" Then
                        If System.IO.File.Exists(S) = True Then
                            LoadProject(S)
                            Exit Sub
                        End If
                    End If
                    If ValidAudioExtension(S) = True Then
                        If System.IO.File.Exists(S) = True Then
                            AudioFile = S
                            Exit Try
                        End If

                    End If

                Next
            Catch ex As Exception
                MsgBox("Error opening command line file:" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Error")
            End Try
        End If
        ' FirstRun is cleared only in memory here; GlobalSettings.SaveSettings in FormClosing
        ' writes it.
        If GlobalSettings.MainWindow.FirstRun Then
            Dim msg As String
            msg = "This is the first time you run [AppTitle]." & vbCrLf & "Would you like to view the help for videos and tips ?"
            msg = Replace(msg, "[AppTitle]", "Easy audio mixer")

            If MsgBox(msg, MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Welcome") = MsgBoxResult.Yes Then
                mnuHelp_Click(Nothing, Nothing)
            End If
            GlobalSettings.MainWindow.FirstRun = False
        End If
        ' AudioFile stays Nothing when no audio file was given. Nothing compares equal to "" in
        ' ShowNewProjectWindow, so the start menu opens without a file.
        ShowNewProjectWindow(AudioFile)
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The start menu, the track editor and the volume popup reach this window through frmMainObj.
        GlobalModule.frmMainObj = Me
        ScaleToDPI()
    End Sub

    ''' <summary>
    ''' Nothing is saved or torn down when the user cancels; otherwise the project is deactivated
    ''' before it is closed.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        FormIsClosing = True
        ' Cancel in the save-changes dialog keeps the program open.
        If SaveFileManager.ShowSaveChangesDialog(Project, True) = MsgBoxResult.Cancel Then
            FormIsClosing = False
            e.Cancel = True
            Exit Sub
        End If
        If Not Project Is Nothing Then
            Project.Deactivate()
            Project.Close()
        End If
        ' Recent files, window and engine settings are kept for the next start.
        GlobalSettings.SaveSettings()
    End Sub

    ''' <summary>
    ''' Only file drops are accepted; every other data format shows the no-drop cursor.
    ''' </summary>
    Private Sub frmMain_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Files that are neither projects nor audio are skipped. Only the first matching file is used,
    ''' and only after the user has not cancelled saving the current project.
    ''' </summary>
    Private Sub frmMain_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        ' Same as the command line in frmMain_Shown: the first project file is loaded, or the
        ' first audio file is handed to the start menu.
        For Each S As String In CType(e.Data.GetData(DataFormats.FileDrop), String())
            If LCase(System.IO.Path.GetExtension(S)) = ".eamixer" OrElse ValidAudioExtension(S) Then
                If SaveFileManager.ShowSaveChangesDialog(Project, True) = MsgBoxResult.Cancel Then Exit Sub
                If LCase(System.IO.Path.GetExtension(S)) = ".eamixer" Then
                    LoadProject(S)
                Else
                    ShowNewProjectWindow(S)
                End If
                Exit Sub
            End If
        Next
    End Sub

    Private Sub CreateKeyboardHandler()


    End Sub

    ''' <summary>
    ''' App is a constant, so only the start menu branch runs. ShowDialog blocks until the start
    ''' menu closes.
    ''' </summary>
    Private Sub ShowNewProjectWindow(ByVal AudioFile As String)
        Const App As String = "EasyAudioMixer"
        Select Case App
            Case "EasyAudioMixer"
Here:
                Dim frmNP As New frmEAMStartMenu
                If AudioFile <> "" Then frmNP.SetNewProjectAudioFile(AudioFile)
                frmNP.ShowDialog()
            Case "KBPiano"
                MsgBox("Give new project new window")
                GoTo Here

            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Does nothing until Cursor_PositionChanged has left a message, and clears the message after
    ''' handling it.
    ''' </summary>
    Private Sub frmThreadTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles frmThreadTimer.Tick

        If frmThreadTimer.Tag Is Nothing Then
            Exit Sub
        End If

        Dim S() As String = Split(frmThreadTimer.Tag, "/")
        Select Case S(0)
            Case "PositionChanged"
                lblPosition.Text = S(1)
                If Not Project Is Nothing AndAlso Project.IsPlaying Then
                    If Project.Util.RecordReadyEnabled = False Then
                        ' 1 / (60 / BPM) equals BPM / 60 beats per second. At 120 BPM with a
                        ' 32-beat project this gives 2, so playback stops once the cursor passes
                        ' beat 34, about one second past the end. The check is skipped while
                        ' record-ready is on.
                        Dim BeatsPerSecond As Double = 1 / (60 / Project.AudioEngine.MidiClock.GetLastTempoBPM)
                        If Project.Cursor.Position > Project.Util.GetProjectLength + BeatsPerSecond Then
                            Me.btnStop_Click(Nothing, Nothing)
                        End If
                    Else

                    End If
                End If

        End Select
        frmThreadTimer.Tag = Nothing
    End Sub

    ''' <summary>
    ''' Returns True whenever the file is an old-format project, even when loading or converting it
    ''' failed and a message was shown, so LoadProject stops there. For any other file the function
    ''' ends without a Return and gives False.
    ''' </summary>
    Private Function CheckAndConvert_EAM1Project(ByVal Filename As String) As Boolean
        If Eam1Import.ProjectFile_Class.Check_If_EAM1_Project(Filename) = True Then

            Dim fln As New Eam1Import.ProjectFile_Class

            If fln.LoadProject(Filename) Then
                ' For an old project named Demo in C:\Songs, the new file is
                ' C:\Songs\Demo\Demo.eamixer, unless GetAvailableDirName picks another free folder
                ' name.
                Dim strDirName As String = System.IO.Path.GetDirectoryName(Filename) & "\" & System.IO.Path.GetFileNameWithoutExtension(Filename)
                strDirName = GetAvailableDirName(strDirName)
                Dim NewEam2 As String = strDirName & "\" & System.IO.Path.GetFileNameWithoutExtension(Filename) & ".eamixer"
                If CreateNewProject(NewEam2, False) Then
                    Eam1Import.ImportProject.LoadProject(Project, fln)
                    Project.Edit.Track.AddNewMain()
                    TrackEditor.UpdateChannelsControls()
                    ' The undo history is cleared so the import steps cannot be undone. The
                    ' converted project is then saved at once to its new path.
                    Project.Undo.ClearAllUndo()
                    btnSave_Click(Me, Nothing)
                    MsgBox("The project has been converted to the new format." & vbCrLf & vbCrLf & _
                           "The new project path is: " & vbCrLf & NewEam2, MsgBoxStyle.Information, "Load project")
                Else
                    MsgBox("Error creating project", MsgBoxStyle.OkOnly, "Error")
                End If

            Else
                MsgBox("Error loading Easy audio mixer 1 project", MsgBoxStyle.Critical)
            End If

            Return True

        End If

    End Function

    ''' <summary>
    ''' Releases the current project and editor before anything else. A file that fails to load or
    ''' gets no path therefore leaves no project open.
    ''' </summary>
    Public Sub LoadProject(ByVal FileName As String)


        If Not Project Is Nothing Then
            Project.Deactivate()
            TrackEditor.Project = Nothing
            Project = Nothing
        End If
        If Not TrackEditor Is Nothing Then
            TrackEditor.Dispose()
        End If
        ' Old-format files are converted into a new project by CreateNewProject, so the normal
        ' loading below is skipped for them.
        If Me.CheckAndConvert_EAM1Project(FileName) Then
            If Not TrackEditor Is Nothing Then
                TrackEditor.UpdateAllChannelsEvents(False)
            End If

            Exit Sub
        End If

        Dim NewProject As ProjectClass = SaveFileManager.LoadProject(FileName)
        If NewProject Is Nothing Then
            MsgBox("Error loading project", MsgBoxStyle.Critical, "Error")
            Exit Sub
        End If
        Project = NewProject
        If Not Project.SetProjectPath(System.IO.Path.GetDirectoryName(FileName), True) Then
            MsgBox("LoadProject:Error setting project path", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If
        Project.FileName = System.IO.Path.GetFileName(FileName)
        ' From here the steps mirror CreateNewProject, with the extra refreshes a project that
        ' already has content needs.
        TrackEditor = New frmTrackEditor()
        TrackEditor.Project = Project


        ProjectChannelEvents = Project.ChannelEventsHandler

        If Not TrackEditor.Visible Then
            TrackEditor.MdiParent = Me
            TrackEditor.Show()
            TrackEditor.WindowState = FormWindowState.Maximized
        End If
        Me.PlaybackCursor = Project.Cursor
        Project.Activate()
        TrackEditor.UpdateChannelsControls()
        TrackEditor.Width += 1

        SelectedChannelID = -1
        ' These calls are made directly after activation so that length, channel menus, solo and
        ' mute state, scrolling, events and the video view match the loaded file.
        Project.RaiseEvent_ProjectLengthChanged(Me)
        UpdateChannelsMenu()

        UpdateMusicTab()
        UpdateChannelTab(-1)

        UpdateRecordButtonToolTip()
        ProjectChannelEvents_ChannelSoloMuteChanged()

        Me.TrackEditor.UpdateVScrollbar()

        Me.TrackEditor.UpdateAllChannelsEvents(False)
        Project.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoChanged, Nothing)

        ' Only files loaded through this path are added to the recent list; converted old projects
        ' return earlier.
        GlobalSettings.MRUList.AddFileToMRU(FileName)
        For Each Ch As AudioChannel In Project.AudioChannels
            Project.ChannelEventsHandler.RaiseEvent_ChannelAdded(Ch.ID)
        Next
        CheckDefaultInput()

    End Sub


    ''' <summary>
    ''' CheckSharewareStatus runs before any control exists and may end the program. An exception in
    ''' InitializeComponent is shown with its stack trace, and construction continues.
    ''' </summary>
    Public Sub New()

        CheckSharewareStatus()
        Try


            Me.InitializeComponent()
        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace)
        End Try

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' An idle engine is stopped and freed before it is set up in fast-bounce mode. TotalSamples is
    ''' the project length in beats converted to samples by the MIDI clock.
    ''' </summary>
    Private Sub btnTestFastBounce_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Project.IsPlayingOrRecording Then
            If Project.IsIdle Then
                Project.AudioEngine.Stop()
                Project.AudioEngine.Free(True, True)
            End If
        End If
        Project.AudioEngine.FastBounceObj.FilePath = "d:\temp\fastbounce.wav"
        With Project
            .AudioEngine.FastBounceObj.TotalSamples = .AudioEngine.MidiClock.GetSample_From_BeatN(.Util.GetProjectLength, 0)
        End With
        If Project.AudioEngine.Init(AudioEngine.AE.EngineRunMode_ENUM.FastBounce, 0) = False Then

        Else

            Project.AudioEngine.Start()
            Project.AudioEngine.Stop()
            Project.AudioEngine.Free(False, True)

        End If

    End Sub


    ''' <summary>
    ''' Export is refused while playing or recording and when the project length is 0. Any idle or
    ''' still-initialized engine is freed before the export dialog opens.
    ''' </summary>
    Private Sub mnuExportTo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuExportTo.Click
        If Project Is Nothing Then Exit Sub
        If Me.Project.IsPlayingOrRecording Then
            MsgBox("Stop playback first", MsgBoxStyle.OkOnly, "Easy audio mixer")
            Exit Sub
        End If

        If Me.Project.Util.GetProjectLength <> 0 Then
            If Not CheckRegistrationClass.IsFullVersion Then
                MsgBox("You are running the shareware version of this software." & vbCrLf & _
                       "The exported audio file will be muted every 15 seconds.", MsgBoxStyle.Information, "Easy audio mixer")
            End If
            If Project.IsIdle Then
                Project.AudioEngine.Stop()
                Project.AudioEngine.Free(True, True)
            End If
            If Project.AudioEngine.Initialized Then Project.AudioEngine.Free(True, True)
            Dim Expt As New frmEAMExport
            Expt.wProject = Project

            Expt.ShowDialog(Me)
        Else
            MsgBox("Project is empty", MsgBoxStyle.OkOnly, "Easy audio mixer")
        End If

    End Sub

    Private Sub timerSelectionScroll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerSelectionScroll.Tick
    End Sub
    ''' <summary>
    ''' Keeps the add button 8 pixels above the tab's bottom and the events view ending 16 pixels
    ''' above the button. With a client height of 400 and a 30-pixel button, the button's top is 362
    ''' and the view is 346 high.
    ''' </summary>
    Private Sub TabPageMusic_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles TabPageMusic.Resize
        With Me.btnChnTAB_AddMusicFile
            .Top = TabPageMusic.ClientRectangle.Height - .Height - 8
        End With
        MusicEventsView1.Height = btnChnTAB_AddMusicFile.Top - 16
    End Sub

    ''' <summary>
    ''' The recent-files submenu is rebuilt from the MRU list each time the File menu opens. Every
    ''' entry's text is the full file path.
    ''' </summary>
    Private Sub FileToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileToolStripMenuItem.DropDownOpening
        Dim ddItems As ToolStripItemCollection = mnuRecent.DropDownItems
        ddItems.Clear()
        For Each fl As String In GlobalSettings.MRUList.Files
            ddItems.Add(fl, Nothing, AddressOf MRUItem_Click)
        Next
    End Sub

    ''' <summary>
    ''' The clicked item's text is the project path added by FileToolStripMenuItem_DropDownOpening.
    ''' </summary>
    Public Sub MRUItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        If SaveFileManager.ShowSaveChangesDialog(Project, True) <> MsgBoxResult.Cancel Then
            Dim mi As ToolStripItem = sender
            LoadProject(mi.Text)
        End If

    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub
    Private Sub EditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditToolStripMenuItem.Click
    End Sub

    Private Sub EditToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles EditToolStripMenuItem.DropDownOpening
        pvSetDropDownMenuStatus(sender)

    End Sub

    ''' <summary>
    ''' Enables every ToolStripMenuItem when a project exists and disables them otherwise.
    ''' Separators and other item types are left as they are.
    ''' </summary>
    Private Sub pvSetDropDownMenuStatus(ByVal wMenu As ToolStripMenuItem)
        Dim Enab As Boolean = True
        If Project Is Nothing Then
            Enab = False
        Else

        End If
        For c As Integer = 0 To wMenu.DropDownItems.Count - 1
            Dim tmpItem As Object = wMenu.DropDownItems(c)
            If TypeOf tmpItem Is ToolStripMenuItem Then
                Dim Mi As ToolStripMenuItem = CType(tmpItem, ToolStripMenuItem)
                Mi.Enabled = Enab
            End If

        Next
    End Sub
    Private Sub ChannelToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles ChannelToolStripMenuItem.DropDownOpening
        pvSetDropDownMenuStatus(sender)
        If Not Project Is Nothing Then
            UpdateChannelsMenu()
        End If
    End Sub

    Private Sub mnuInstruments_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mnuInstruments.DropDownOpening
        pvSetDropDownMenuStatus(sender)
        If Project Is Nothing Then Exit Sub

    End Sub

    ''' <summary>
    ''' The configuration dialog does not open while a project is playing or recording.
    ''' </summary>
    Private Sub ConfigurationToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuConfiguration.Click
        If Not Project Is Nothing AndAlso Project.IsPlayingOrRecording Then
            Exit Sub
        End If
        Dim frm As New frmEAMConfig
        frm.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' In the full version a valid key returns at once. Otherwise the key dialog must end with OK
    ''' or the program stops, and after OK the trial check below still runs. When CheckInstallDate
    ''' returns more than 30, the evaluation message appears and the program ends whatever the
    ''' answer.
    ''' </summary>
    Private Sub CheckSharewareStatus()
        Dim Reg As New CheckRegistrationClass()
        If CheckRegistrationClass.IsFullVersion Then
            If Reg.CheckValidKey Then Exit Sub
            Dim Recover As New frmKeyDialog()
            If Recover.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                End
            End If

        End If
        If CheckRegistrationClass.CheckInstallDate() > 30 Then
            If MsgBox("The evaluation period has ended. If you wish to continue using the software, " & vbCrLf & "you will need to purchase Easy audio mixer. Click OK to get more information" & vbCrLf & "about the ordering process.", MsgBoxStyle.OkCancel, "Trial period") = MsgBoxResult.Ok Then
                ShellOpen(CheckRegistrationClass.RegLink)
            End If
            End
        End If
    End Sub

    Private Sub mnuForum_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuWebsite.Click
        ShellOpen("http://www.dalnezo.com")
    End Sub

    ''' <summary>
    ''' The main window is disabled while CleanUp runs with the progress form. It is enabled again
    ''' only after the completion message, and AllowClose is set just before the progress form is
    ''' closed.
    ''' </summary>
    Private Sub mnuCleanUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCleanUp.Click
        Dim msg As String = "This will send all unused files from the audio folder " & vbCrLf & _
        "to the Recycle bin. " & vbCrLf & _
        "This will also clear the undo history." & vbCrLf & _
        vbCrLf & _
        "Continue ?"
        If MsgBox(msg, MsgBoxStyle.YesNo, "Clean up") = MsgBoxResult.Yes Then
            If Not Project Is Nothing Then
                If Project.IsPlayingOrRecording Then Exit Sub
                Dim frmCl As frmCleanUp = New frmCleanUp
                frmCl.Show(Me)
                Me.Enabled = False
                Project.Util.CleanUp(True, frmCl)
                MsgBox("Clean up complete !", MsgBoxStyle.Information, "Easy audio mixer")
                Me.Enabled = True
                frmCl.AllowClose = True
                frmCl.Close()
            End If

        End If


    End Sub

    ''' <summary>
    ''' A volume factor of 0.75 shows as "Vol: 75%".
    ''' </summary>
    Public Sub UpdateVolumeButton()
        btnVolume.Text = "Vol: " & CInt(AudioEngine.AE_WDM.WDM_VolumeFactor * 100) & "%"
    End Sub
    ''' <summary>
    ''' The popup opens at the button's left edge, just below mainBar, in screen coordinates. Its
    ''' track bar is set from the factor on the same 0–100 scale.
    ''' </summary>
    Private Sub btnVolume_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVolume.Click
        Dim pt As Point = mainBar.PointToScreen(New Point(btnVolume.Bounds.Left, mainBar.Height))
        Dim frm As New frmMainVolume
        frm.Left = pt.X
        frm.Top = pt.Y
        frm.Show(Me)
        frm.TrackBar1.Value = AudioEngine.AE_WDM.WDM_VolumeFactor * 100

    End Sub

    ''' <summary>
    ''' Also called by CheckDefaultInput with the string "newproject" as sender. Playback is stopped
    ''' before the dialog, and StartStopIdleIfNecessary runs afterwards whatever the dialog result.
    ''' </summary>
    Private Sub InputToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAudioInput.Click
        If Project Is Nothing Then
            MsgBox("Please create a project first", MsgBoxStyle.Information, "Set audio input")

        Else
            Project.StopPlayback(True)
            Dim Frm As New frmChooseInput
            Frm.Project = Project

            If TypeOf sender Is String AndAlso DirectCast(sender, String) = "newproject" Then
                Frm.Label2.Visible = True
            End If

            ' On OK the chosen device becomes the saved default and is applied to every channel.
            ' Each channel then raises UpdateProperties so its controls show the new input.
            If Frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                GlobalSettings.Engine.DefaultInput = Frm.SelectedDeviceName

                Project.Audio.SetAllChannelsInputToDefaultDevice()
                For Each Ch As AudioChannel In Project.AudioChannels
                    Ch.RaiseEvent_UpdateProperties()
                Next

            End If
            Project.StartStopIdleIfNecessary()
        End If

    End Sub

    ''' <summary>
    ''' The help program's path from the settings is made absolute and then full before it is
    ''' started.
    ''' </summary>
    Private Sub mnuHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuHelp.Click
        Dim Path As String = My.Settings.HelpApp
        ' The full path: under Mono a "\" left in it would start the program outside its own
        ' folder, where its libraries are not found.
        Path = System.IO.Path.GetFullPath(GetAbsolutePath(Path, False))
        System.Diagnostics.Process.Start(Path)


    End Sub

    Private Sub mnuBuy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuBuy.Click
        ShellOpen(CheckRegistrationClass.RegLink)
    End Sub


    ''' <summary>
    ''' Key presses less than 100 ms after the previous one are ignored, using PrevKeyDown. Keys are
    ''' forwarded to the track editor only when this window or the editor is active and the focused
    ''' control is not a TextBox, so typing is not taken as shortcuts.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Project IsNot Nothing Then
            If Environment.TickCount - PrevKeyDown < 100 Then Exit Sub
            PrevKeyDown = Environment.TickCount
            Dim frm As Form = Form.ActiveForm
            If frm Is Me OrElse frm Is TrackEditor AndAlso Not TrackEditor Is Nothing Then
                Dim ctl As Control = frm.ActiveControl
                If TypeOf ctl Is TextBox Then Exit Sub
                TrackEditor.frmTrackEditor_KeyDown(Me, e)
            End If

        End If

    End Sub

    Private Sub mnuShortCuts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShortCuts.Click
        frmShortCuts.ShowDialog(Me)
    End Sub


    Private Sub frmMain_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Me.Scroll

    End Sub

    ''' <summary>
    ''' Asks before replacing an existing video. The add runs only when the file dialog ends with
    ''' OK, along with its audio-only choice.
    ''' </summary>
    Public Sub mnuAddVideo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAddVideo.Click
        If Project Is Nothing Then
            MsgBox("Please create or load" & vbCrLf & _
                   "a project to a add a video file", MsgBoxStyle.Exclamation, "Add video")
            Exit Sub
        End If
        If Project.Video.VideoFile <> "" Then
            If MsgBox("This will replace the current video file" & vbCrLf & _
                      "Continue ?", MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Add video") = MsgBoxResult.No Then Exit Sub
        End If

        Dim Frm As frmAddVideoFile = New frmAddVideoFile
        Dim Result As DialogResult = Frm.ShowDialog(Me)
        If Result = Windows.Forms.DialogResult.OK Then
            Project.Util.AddVideoFile(Frm.SelectedVideoFile, Frm.chkAudioOnly.Checked, Me)
        End If
    End Sub


    ''' <summary>
    ''' Does nothing when the project has no video. The channel order is saved before any channel is
    ''' removed. Only the first channel marked as video audio is removed, and Exit For ends the loop
    ''' right after the removal.
    ''' </summary>
    Private Sub mnuRemoveVideo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRemoveVideo.Click
        If Project Is Nothing Then Exit Sub
        Dim DeleteVideoAudio As Boolean = False
        Dim tmpChannelRemove As UndoState.ChannelRemoved
        If Me.Project.Video.VideoFile <> "" Then
            If MsgBox("Remove video's audio channel too ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Remove video") = MsgBoxResult.Yes Then
                DeleteVideoAudio = True
            End If
            Dim NewUndo As UndoClass = New UndoClass("remove video", 0, UndoState.UndoStateTypeENUM.Video, 0)
            Dim NewState As New UndoState.VideoChange
            Dim NewStateOrder As New UndoState.ChannelOrder
            NewStateOrder.SaveState(Project, 0)

            If DeleteVideoAudio Then
                For Each Ch As AudioChannel In Me.Project.AudioChannels
                    If Ch.IsVideoAudio Then
                        tmpChannelRemove = New UndoState.ChannelRemoved
                        tmpChannelRemove.SaveState(Project, Ch.ID)
                        Project.Edit.Track.RemoveChannel(Ch.ID)

                        Exit For
                    End If
                Next
                Me.Project.RaiseEvent_UpdateTracksView(Me)

            End If

            NewState.SaveState(Project, 0)
            Project.Video.RemoveVideo()

            ' When a channel was removed, its state and the earlier channel order go into the undo
            ' entry before the video state.
            If tmpChannelRemove IsNot Nothing Then
                NewUndo.States.Add(tmpChannelRemove)
                NewUndo.States.Add(NewStateOrder)
            End If
            NewUndo.States.Add(NewState)
            Me.Project.Undo.AddUndo(NewUndo)
        End If

    End Sub

    ''' <summary>
    ''' The check marks are read from the project and the editor each time the Video menu opens, so
    ''' they match the current state.
    ''' </summary>
    Private Sub mnuVideo_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mnuVideo.DropDownOpening
        If Project IsNot Nothing Then
            Me.mnuVideoView_Snapshotbar.Checked = Project.Video.ShowVideoBar
            If Me.TrackEditor IsNot Nothing Then
                Me.mnuVideoView_Video.Checked = Me.TrackEditor.IsVideoVisible
            End If

        End If

    End Sub


    Private Sub mnuVideoView_Snapshotbar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuVideoView_Snapshotbar.Click
        Project.Video.ShowVideoBar = Not Project.Video.ShowVideoBar
    End Sub


End Class
