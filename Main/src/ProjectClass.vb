' Holds one project's state (audio and MIDI channels, their display order, tempo, time and key
' signature lists, markers, helper objects and an audio engine) and drives idle, playback and
' recording on that engine. Channels are found by ID with linear searches, and ChannelsOrder
' supplies their display order. Starting goes through pvStartEngine: it initializes the engine at
' the sample for the cursor position, rebuilds the recorder's file writers, and starts a 100 ms
' timer that moves the cursor from the engine's sample position. StartRecording and StopRecording
' open and close per-channel take records, and StopPlayback turns those takes into audio events
' with undo entries. The clipboard is shared by all projects, and its events reach only the
' project whose Activate ran most recently.
Imports System.IO
Imports System.Xml
Imports System.ComponentModel
Imports System.Threading
Imports AudioEngine
Imports AudioEngine_AE = AudioEngine.AE

Public Class ProjectClass
    Implements IDisposable

    ''' <summary>
    ''' Pairs a form with the channel it belongs to, so the project can keep track of open channel
    ''' forms; ChannelForm_FormClosed removes an entry when its form closes.
    ''' </summary>
    Private Class ChannelFormsClass

        Public wForm As Form
        Public ChannelID As Long

    End Class

    ''' <summary>
    ''' Cache of waveform snapshots, one per source file. Util_GetWaveFormSnapshot matches entries
    ''' by path, ignoring case, and treats an entry as stale when the file's last-write ticks
    ''' differ.
    ''' </summary>
    Public WaveFormSnapshotCache As New List(Of WaveSnapshot)
    Private ChannelForms As New List(Of ChannelFormsClass)

    ''' <summary>
    ''' Shared across instances: each constructor takes the current value and increments it, so the
    ''' first project gets 1, the next 2, and so on for the life of the process.
    ''' </summary>
    Private Shared ProjectIDCounter As Integer = 1
    Public ProjectID As Integer

    Public WithEvents VSTi As New VstInstruments(Me)
    Public WithEvents Edit As New EditClass(Me)
    Public WithEvents Settings As New Project_Settings(Me)
    Public WithEvents Audio As New Project_Audio(Me)
    Public WithEvents Undo As New UndoManager(Me)

    'Dont serialize - shared (same for all projects)
    Public Shared WithEvents Clipboard As New ClipboardManager()

    Public Video As New Project_VideoInfo(Me)
    Public ChannelEventsHandler As New Project_ChannelEventsHandler(Me)
    Public TrackEditorSettings As New frmTrackEditorSettings
    Public Util As New Project_Util(Me)
    Public Paths As New Project_Paths()

    'Dont serialize
    Public WithEvents AudioEngine As New AudioEngine.AE()

    Public AudioChannels As New List(Of AudioChannel)
    Public MidiChannels As New List(Of MidiChannel)

    Private wFileName As String

    ''' <summary>
    ''' Kept as the project-specific cursor type because the playback timer calls
    ''' Project_SetPosition on it; outside code only sees it as PlaybackCursor through the Cursor
    ''' property.
    ''' </summary>
    Private wCursor As New PlaybackCursorPROJECT(Me)
    Public Markers As New Generic.List(Of MidiFileImport.Marker)

    ''' <summary>
    ''' Not created here. Activate points it at the engine clock's TempoEvents list, so it is
    ''' Nothing until Activate runs and afterwards is the same list the engine uses.
    ''' </summary>
    Public TempoList As Generic.List(Of MidiEvent)
    Public TimeSignatureList As New Generic.List(Of MidiEvent)
    Public KeySignatureList As New Generic.List(Of MidiEvent)
    ''' <summary>
    ''' Channel IDs in display order. ChannelOrder and FirstSelectedChannel walk this list rather
    ''' than AudioChannels or MidiChannels.
    ''' </summary>
    Public ChannelsOrder As New Generic.List(Of Long)

    ''' <summary>
    ''' Last ID handed out. IDCounter increments before returning, so after a reset to 0 the next ID
    ''' is 1.
    ''' </summary>
    Private privIDCounter As Long = 0 'Dont serialize

    ''' <summary>
    ''' Same as reading IDCounter, so each call uses up one ID.
    ''' </summary>
    Public Function GetIDCounter() As Long
        Return IDCounter
    End Function

    ''' <summary>
    ''' Reading this property has a side effect: every Get advances the counter. For example, with
    ''' privIDCounter at 5 a read returns 6 and leaves 6 stored, and the next read returns 7.
    ''' </summary>
    Public ReadOnly Property IDCounter() As Long
        Get
            privIDCounter += 1
            Return privIDCounter
        End Get
    End Property

    ''' <summary>
    ''' The next read of IDCounter returns newValue + 1. Setting a value below an ID already in use
    ''' lets later IDs repeat existing ones.
    ''' </summary>
    Public Sub SetIDCounter(ByVal newValue As Long)
        privIDCounter = newValue
    End Sub

#Region "ChannelsPublic"

    ''' <summary>
    ''' Zero-based position of the ID in ChannelsOrder, or -1 if it is absent. If an ID appears
    ''' twice, the first position wins.
    ''' </summary>
    Public ReadOnly Property ChannelOrder(ByVal ID As Long) As Integer
        Get
            Dim i As Integer
            For i = 0 To ChannelsOrder.Count - 1
                If ChannelsOrder(i) = ID Then Return i
            Next

            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Linear search by ID; returns Nothing when no audio channel has it.
    ''' </summary>
    Public ReadOnly Property AudioChannel(ByVal ID As Long) As AudioChannel
        Get
            For Each AC As AudioChannel In AudioChannels
                If AC.ID = ID Then Return AC
            Next

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property MidiChannel(ByVal ID As Long) As MidiChannel
        Get
            For Each M As MidiChannel In MidiChannels
                If M.ID = ID Then Return M
            Next

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Audio channels are searched before MIDI channels, so an ID present in both lists resolves to
    ''' the audio channel. The result is Nothing when neither list has the ID, and callers must
    ''' type-check the returned Object.
    ''' </summary>
    Public ReadOnly Property Channel(ByVal ID As Long) As Object
        Get
            Dim C As Object = AudioChannel(ID)
            If C IsNot Nothing Then Return C

            Return MidiChannel(ID)
        End Get
    End Property

    ''' <summary>
    ''' Builds a new ArrayList on each call: all audio channels, then all MIDI channels, in list
    ''' order rather than display order. Adding to or removing from the result does not change the
    ''' project's lists.
    ''' </summary>
    Public ReadOnly Property Channels() As ArrayList
        Get
            Dim L As New ArrayList
            L.AddRange(AudioChannels)
            L.AddRange(MidiChannels)
            Return L
        End Get
    End Property

    ''' <summary>
    ''' Returns a cached snapshot when its file is unchanged. Otherwise it drops the stale entry and
    ''' its files, generates a new snapshot, saves it into the snapshot cache folder under the first
    ''' free number, adds it to the cache and returns it.
    ''' </summary>
    Public Function Util_GetWaveFormSnapshot(ByVal FilePath As String) As WaveSnapshot
        Dim sn As WaveSnapshot
        For Each sn In WaveFormSnapshotCache
            If StrComp(sn.FilePath, FilePath, CompareMethod.Text) = 0 Then

                ' A changed last-write time means the waveform may differ, so the snapshot is
                ' rebuilt instead of reused.
                If sn.FileLastWriteTICKS = System.IO.File.GetLastWriteTime(FilePath).Ticks Then
                    Return sn
                Else
                    'File has changed - delete snapshot

                    If sn.SnapshotPath <> "" Then
                        ' Both cache files are deleted independently, and errors are ignored so
                        ' that a missing or locked file does not stop the rebuild.
                        Try : IO.File.Delete(sn.SnapshotPath & ".xml") : Catch ex As Exception : End Try
                        Try : IO.File.Delete(sn.SnapshotPath & ".dat") : Catch ex As Exception : End Try
                    End If
                    ' Removing from the list inside For Each works here only because Exit For
                    ' follows at once and the enumerator is never advanced again.
                    WaveFormSnapshotCache.Remove(sn)
                    Exit For
                End If
            End If
        Next

        'Not found - create it
        Dim n As New WaveSnapshot
        ' On failure a message box is shown, and the same object still falls through to be cached
        ' and returned, without a SnapshotPath.
        If Not n.GenerateSnapshotFromFile(FilePath) Then
            MsgBox("Error generating snapshot: " & vbNewLine & FilePath, MsgBoxStyle.Critical, "Easy audio mixer")

        Else

            If Not IO.Directory.Exists(Paths.SnapshotCachePath) Then
                Try
                    IO.Directory.CreateDirectory(Paths.SnapshotCachePath)
                Catch ex As Exception
                End Try
            End If
            Dim i As Integer = 0
            Dim FN As String
            ' Probes numbered names until one has no .xml file: if 0.xml and 1.xml exist, the
            ' snapshot is saved as 2.xml and 2.dat. Only the .xml file is checked. If
            ' SaveObjectData fails, the loop ends with no SnapshotPath set.
            Do
                FN = Paths.SnapshotCachePath & "\" & i
                If Not IO.File.Exists(FN & ".xml") Then
                    ' Stored before saving so that the freshness check at the top of this function
                    ' can match it on later calls.
                    n.FileLastWriteTICKS = System.IO.File.GetLastWriteTime(FilePath).Ticks
                    If Not n.SaveObjectData(FN & ".xml") Then Exit Do
                    n.SaveDataArray(FN & ".dat")
                    n.SnapshotPath = FN
                    Exit Do
                End If
                i += 1
            Loop

        End If
        WaveFormSnapshotCache.Add(n)
        Return n
    End Function

#End Region


#Region "Channel Events"

    ''' <summary>
    ''' One record per recording input channel per take. Open stays True until StopRecording stamps
    ''' the end beat and the take number. pvProcessRecordingData later turns each record into an
    ''' audio event.
    ''' </summary>
    Private Class RecordedEventData

        Public FilePath As String
        Public ChannelID As Long
        Public StartBeatN As Double
        Public EndBeatN As Double
        Public Open As Boolean = True
        Public RecordingCounter As Integer

    End Class

    'Events
#Region "Events"

    'Project
    Public Event VideoObjectMessage(ByVal Sender As Object, ByVal Message As Project_VideoInfo.MessagesEnum, ByVal MessageData As Object)


    'UndoManager event forwarders
    Public Event DoBackup()


    'ProjectClass events
    Public Event UpdateUndoRedoList()
    Public Event RedrawTrackController(ByVal Sender As Object, ByVal ChannelID As Long)
    Public Event UpdateTracksView(ByVal Sender As Object)
    Public Event UpdateEventsView(ByVal Sender As Object, ByVal ChannelID As Long)
    Public Event RedrawEventsCtrl(ByVal Sender As Object, ByVal ChannelID As Long)

    Public Event ProjectLengthChanged(ByVal Sender As Object)
    Public Event ChangedProjectName(ByVal Sender As Object)
    Public Event ClearEventSelection(ByVal Sender As Object)
    Public Event UpdateChannelPropertiesTab(ByVal sender As Object, ByVal ChannelID As Long)


    ''' <summary>
    ''' These wrappers let other objects trigger the project's events, because a Visual Basic event
    ''' can only be raised from inside the class that declares it.
    ''' </summary>
    Public Sub RaiseEvent_ProjectLengthChanged(ByVal Sender As Object)
        RaiseEvent ProjectLengthChanged(Sender)
    End Sub

    Public Sub RaiseEvent_VideoObjectMessage(ByVal Sender As Object, ByVal Message As Project_VideoInfo.MessagesEnum, ByVal MessageData As Object)
        RaiseEvent VideoObjectMessage(Sender, Message, MessageData)
    End Sub

    Public Sub RaiseEvent_UpdateTracksView(ByVal sender As Object)
        RaiseEvent UpdateTracksView(sender)
    End Sub

    Public Sub RaiseEvent_UpdateChannelPropertiesTab(ByVal sender As Object, ByVal ChannelID As Long)
        RaiseEvent UpdateChannelPropertiesTab(sender, ChannelID)
    End Sub


    Public Sub RaiseEvent_RedrawEventsCtrl(ByVal Sender As Object, ByVal ChannelID As Long)
        RaiseEvent RedrawEventsCtrl(Sender, ChannelID)

    End Sub

    Public Sub RaiseEvent_RedrawTrackController(ByVal Sender As Object, ByVal ChannelID As Long)
        RaiseEvent RedrawTrackController(Sender, ChannelID)
    End Sub

    Public Sub RaiseEvent_UpdateEventsView(ByVal Sender As Object, ByVal ChannelID As Long)
        RaiseEvent UpdateEventsView(Sender, ChannelID)

    End Sub

    Public Event RequestBrushArea(ByVal ChannelID As Long, ByRef Area As GFTrackEventsCtrlParentClass.BrushAreaStruct)
    ''' <summary>
    ''' Default property, so project(ChannelID) raises RequestBrushArea and returns whatever a
    ''' handler writes into the ByRef argument. With no handler, it returns the structure's default
    ''' value.
    ''' </summary>
    Default Public ReadOnly Property ChannelBrushArea(ByVal ChannelID As Long) As GFTrackEventsCtrlParentClass.BrushAreaStruct
        Get
            Dim b As GFTrackEventsCtrlParentClass.BrushAreaStruct
            RaiseEvent RequestBrushArea(ChannelID, b)
            Return b
        End Get
    End Property

#End Region
#End Region

    Public ReadOnly Property MainPath() As String
        Get
            Return Paths.MainPath
        End Get
    End Property

    Public Function SetProjectPath(ByVal path As String, ByVal CreateProjectFolder As Boolean) As Boolean
        Return Paths.SetMainPath(path, CreateProjectFolder)
    End Function

    Public ReadOnly Property DisplayName() As String
        Get
            ' File name without folder or extension; for example, a FileName ending in Mix.proj
            ' gives Mix.
            Return Path.GetFileNameWithoutExtension(wFileName)
        End Get
    End Property

    Public Property FileName() As String
        Get
            Return wFileName
        End Get
        Set(ByVal Value As String)
            ' ChangedProjectName is raised on every assignment, even when the value does not
            ' change.
            wFileName = Value
            RaiseEvent ChangedProjectName(Me)
        End Set
    End Property

    Public ReadOnly Property Cursor() As PlaybackCursor
        Get
            Return wCursor
        End Get
    End Property

    ''' <summary>
    ''' Checks channels in display order and returns the ID of the first selected one, or -1 if none
    ''' is selected. IDs in ChannelsOrder that match no channel are skipped.
    ''' </summary>
    Public ReadOnly Property FirstSelectedChannel() As Long
        Get
            Dim wChannel As Object
            Dim i As Integer, ID As Long
            For i = 0 To ChannelsOrder.Count - 1
                ID = ChannelsOrder(i)
                wChannel = Channel(ID)
                If TypeOf wChannel Is AudioChannel Then
                    If CType(wChannel, AudioChannel).Selected Then Return ID
                ElseIf TypeOf wChannel Is MidiChannel Then
                    If CType(wChannel, MidiChannel).Selected Then Return ID
                End If
            Next

            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Field initializers have already run at this point, so the helper objects and the engine
    ''' exist before the clock is configured.
    ''' </summary>
    Public Sub New()
        ProjectID = ProjectIDCounter
        ProjectIDCounter += 1

        ' A new project's engine clock starts at 60 BPM in single-BPM mode.
        AudioEngine.MidiClock.BPM = 60
        AudioEngine.MidiClock.SingleBPM_Mode = True

        ' Seeds one time-signature event at beat 0 with fixed data bytes. Its ID comes from
        ' IDCounter, which is 1 unless something earlier in construction already read the counter.
        Dim tev As New MidiEvent
        tev.ID = IDCounter
        tev.BeatN = 0
        tev.EventType = MidiEvent.MidiEvent_Type.TimeSignature
        tev.Data(0) = 5
        tev.Data(1) = 2
        tev.Data(2) = 8 * 2 + 2
        tev.Data(3) = 8
        TimeSignatureList.Add(tev)
    End Sub

    ''' <summary>
    ''' Counts only audio channels of the Input type; other audio channels and MIDI channels are not
    ''' included.
    ''' </summary>
    Public ReadOnly Property TotalAudioInputChannels() As Integer
        Get
            Dim i As Integer = 0
            Dim AC As AudioChannel

            For Each AC In AudioChannels
                If AC.Type = Main.AudioChannel.AudioChannelType.Input Then
                    i += 1
                End If
            Next

            Return i

        End Get
    End Property

    ''' <summary>
    ''' Makes this the working project: binds TempoList to the engine clock, rewinds the cursor,
    ''' routes the shared clipboard's events here, refreshes listeners, then initializes the engine
    ''' in Idle mode at sample 0. The return value is the result of Init, and the engine is not
    ''' started here.
    ''' </summary>
    Public Function Activate() As Boolean
        TempoList = Me.AudioEngine.MidiClock.TempoEvents
        Cursor.SetPosition(0)

        ProjectClass.Clipboard.Project = Me

        RaiseEvent ProjectLengthChanged(Me)
        RaiseEvent UpdateUndoRedoList()

        Return Me.AudioEngine.Init(AudioEngine_AE.EngineRunMode_ENUM.Idle, 0)
    End Function

    ''' <summary>
    ''' Frees the engine and closes the video window. Clipboard.Project is left pointing at this
    ''' project.
    ''' </summary>
    Public Sub Deactivate()

        Me.AudioEngine.Free(False, True)
        RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoCloseWindow, Nothing)

    End Sub

    Public Sub Close()

        Dispose()

    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' The engine is freed only on the first call; later calls skip it.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Me.AudioEngine.Free(False, True)
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    ''' <summary>
    ''' Passes the edit object's redraw request on to the project's own listeners.
    ''' </summary>
    Private Sub Edit_evUpdateEventsView(ByVal Sender As Object, ByVal ChannelID As Long) Handles Edit.evUpdateEventsView
        RaiseEvent UpdateEventsView(Sender, ChannelID)
    End Sub

    ''' <summary>
    ''' The dirty flag is the undo manager's UndoAdded flag, so setting False marks the project
    ''' unchanged until the next undo entry is added.
    ''' </summary>
    Public Property FileChanged() As Boolean
        Get
            Return Undo.UndoAdded
        End Get
        Set(ByVal Value As Boolean)
            Undo.UndoAdded = Value
        End Set
    End Property

    Private Sub Undo_evDoBackup() Handles Undo.evDoBackup
        RaiseEvent DoBackup()
    End Sub

    Private Sub Undo_evUpdateUndoRedoList() Handles Undo.evUpdateUndoRedoList
        RaiseEvent UpdateUndoRedoList()
    End Sub

    ''' <summary>
    ''' The FormClosed handler removes the entry on its own. Registering the same form twice creates
    ''' two entries, and one close removes only the first.
    ''' </summary>
    Public Sub AddChannelFormToList(ByVal ChannelID As Long, ByVal wForm As Form)
        Dim n As New ChannelFormsClass
        n.ChannelID = ChannelID
        n.wForm = wForm

        AddHandler wForm.FormClosed, AddressOf ChannelForm_FormClosed

        ChannelForms.Add(n)

    End Sub

    ''' <summary>
    ''' Removes the first entry whose form is the closing form, then stops.
    ''' </summary>
    Private Sub ChannelForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Dim i As Integer
        For i = 0 To ChannelForms.Count - 1
            If ChannelForms(i).wForm Is sender Then
                ChannelForms.RemoveAt(i)
                Return
            End If
        Next

    End Sub

    ''' <summary>
    ''' Handlers for a Shared WithEvents field must be Shared, so this one forwards to the instance
    ''' stored in Clipboard.Project. That means only the project activated last receives clipboard
    ''' events, and Activate must have run before the clipboard raises anything.
    ''' </summary>
    Private Shared Sub sharedClipboard_ClearSelection() Handles Clipboard.ClearSelection
        ProjectClass.Clipboard.Project.Clipboard_ClearSelection()
    End Sub

    Private Sub Clipboard_ClearSelection()
        ' The shared clipboard is passed as the sender.
        RaiseEvent ClearEventSelection(Clipboard)
    End Sub

    Private Shared Sub sharedClipboard_UpdateChannels(ByVal ChannelsList() As Long) Handles Clipboard.UpdateChannels
        ProjectClass.Clipboard.Project.Clipboard_UpdateChannels(ChannelsList)
    End Sub

    ''' <summary>
    ''' IDs of 0 or below are skipped; only positive IDs get an events-view refresh.
    ''' </summary>
    Private Sub Clipboard_UpdateChannels(ByVal ChannelsList() As Long)
        Dim ID As Long
        For Each ID In ChannelsList
            If ID > 0 Then
                RaiseEvent_UpdateEventsView(Me, ID)
            End If
        Next
    End Sub

#Region "Audio Engine"

    ''' <summary>
    ''' Answers the engine's queries: CanEnableInput always gets -1. StopEngine gets -1 only when
    ''' the engine is not running or is running in Idle mode. Every other message gets 0.
    ''' </summary>
    Private Sub AudioEngine_evMessageToHost(ByVal Message As AudioEngine_AE.MessageToHostENUM, ByRef ReturnValue As Integer) Handles AudioEngine.evMessageToHost
        ReturnValue = 0
        Select Case Message
            Case AudioEngine_AE.MessageToHostENUM.CanEnableInput
                ReturnValue = -1
            Case AudioEngine_AE.MessageToHostENUM.StopEngine
                If Not Me.AudioEngine.IsRunning OrElse Me.AudioEngine.CurrentRunMode = AudioEngine_AE.EngineRunMode_ENUM.Idle Then
                    ReturnValue = -1
                End If
        End Select
    End Sub


#Region "Playback/Recording"


    Public Event evStartRecording(ByVal Cursor As PlaybackCursor)   'Events that can be used by the video display object
    Public Event evStartPlayback(ByVal Cursor As PlaybackCursor)    'Events that can be used by the video display object
    Public Event evStopRecording(ByVal Cursor As PlaybackCursor)    'Events that can be used by the video display object
    Public Event evStopPlayback(ByVal Cursor As PlaybackCursor)     'Events that can be used by the video display object

    ''' <summary>
    ''' Created with an infinite due time, so it does not tick until pvStartEngine calls Change(0,
    ''' 100). StopPlayback parks it again, and its callback runs on a thread-pool thread.
    ''' </summary>
    Private PlaybackTimer As New Threading.Timer(AddressOf PlaybackTimer_PROC, Nothing, Threading.Timeout.Infinite, 100)
    ''' <summary>
    ''' Tempo map index used when converting samples to beats; pvStartEngine resets it to 0, and it
    ''' is not set to anything else here.
    ''' </summary>
    Private Playback_TempoMap As Integer
    Private PlaybackTimer_Lock As New Object

    ''' <summary>
    ''' Converts the engine's current playback sample to a beat and moves the cursor there. The lock
    ''' is shared with StopPlayback, so stopping the timer waits for a tick that is already running.
    ''' </summary>
    Private Sub PlaybackTimer_PROC(ByVal state As Object)
        'Timer uses a different thread context - make sure it is Syncronized
        SyncLock PlaybackTimer_Lock
            With Me.AudioEngine
                Me.wCursor.Project_SetPosition(.MidiClock.GetBeatN_From_Sample(.PlaybackSamplePos, Playback_TempoMap), True)
            End With
        End SyncLock
    End Sub

    ''' <summary>
    ''' The engine must be running and in Playback or Recording mode; an initialized engine that is
    ''' not running counts as neither.
    ''' </summary>
    Public ReadOnly Property IsPlayingOrRecording() As Boolean
        Get
            If Me.AudioEngine.IsRunning AndAlso (Me.AudioEngine.CurrentRunMode = AudioEngine_AE.EngineRunMode_ENUM.Playback OrElse Me.AudioEngine.CurrentRunMode = AudioEngine_AE.EngineRunMode_ENUM.Recording) Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property IsIdle() As Boolean
        Get
            If Me.AudioEngine.IsRunning AndAlso Me.AudioEngine.CurrentRunMode = AudioEngine_AE.EngineRunMode_ENUM.Idle Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property IsRecording() As Boolean
        Get
            If Me.AudioEngine.IsRunning AndAlso Me.AudioEngine.CurrentRunMode = AudioEngine_AE.EngineRunMode_ENUM.Recording Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property IsPlaying() As Boolean
        Get
            If Me.AudioEngine.IsRunning AndAlso Me.AudioEngine.CurrentRunMode = AudioEngine_AE.EngineRunMode_ENUM.Playback Then Return True
            Return False
        End Get
    End Property

    Enum StallEngineResult
        NotStalled = 0
        Stalled = 1
        AlreadyStalled = 2
    End Enum

    ''' <summary>
    ''' Stall state saved by StallEngine and consumed by ResumeEngine. pvStartEngine clears
    ''' EngineStalled, so a fresh start cancels a pending resume.
    ''' </summary>
    Private EngineStalled As Boolean
    Private StallSamplePos As Long
    Private EngineRunMode As Integer

    ''' <summary>
    ''' Pauses a running engine so it can be reconfigured. It returns False with NotStalled only
    ''' while recording, and True otherwise. If the engine is not running, Result is still Stalled
    ''' but EngineStalled stays False, so the matching ResumeEngine does nothing. A nested call gets
    ''' AlreadyStalled, which ensures only the outermost caller's ResumeEngine restarts the engine.
    ''' </summary>
    Public Function StallEngine(ByRef Result As StallEngineResult) As Boolean
        Result = StallEngineResult.Stalled

        If Not EngineStalled Then
            If Me.AudioEngine.IsRunning Then
                If Me.AudioEngine.CurrentRunMode = AudioEngine_AE.EngineRunMode_ENUM.Recording Then
                    Result = StallEngineResult.NotStalled
                    Return False
                Else
                    ' Mode and sample position are saved before stopping so that ResumeEngine can
                    ' restart the engine at the same spot.
                    EngineRunMode = Me.AudioEngine.CurrentRunMode
                    StallSamplePos = Me.AudioEngine.PlaybackSamplePos
                    Me.AudioEngine.Stop()
                    Me.AudioEngine.Free(True, False)
                    EngineStalled = True
                End If
            End If
        Else
            Result = StallEngineResult.AlreadyStalled
        End If

        Return True

    End Function


    ''' <summary>
    ''' Acts only on a Stalled result. It re-initializes the engine in the saved mode at the saved
    ''' sample and starts it. If Init fails, it returns quietly with EngineStalled already cleared.
    ''' </summary>
    Public Sub ResumeEngine(ByVal PreviousResult As StallEngineResult)
        If PreviousResult = StallEngineResult.NotStalled Or PreviousResult = StallEngineResult.AlreadyStalled Then Return

        If EngineStalled Then
            EngineStalled = False
            If Not Me.AudioEngine.IsRunning Then
                If Not Me.AudioEngine.Init(EngineRunMode, StallSamplePos) Then Return
                Me.AudioEngine.Start()
            End If
        End If

    End Sub

    ' Seek
    Public Sub Seek(ByVal NewPosition As Double)
        ' Seeking is ignored while recording, and negative positions are clamped to 0. During
        ' playback the engine is stopped and restarted at the new position, so any takes recorded
        ' during that playback are processed into events first.
        If Me.IsRecording Then Exit Sub

        If NewPosition < 0 Then NewPosition = 0

        If Me.IsPlaying Then
            Me.StopPlayback(False)
            Me.wCursor.SetPosition(NewPosition)
            Me.StartPlayback()
        Else
            Me.wCursor.SetPosition(NewPosition)
        End If

    End Sub

    ' IDLE
    Public Function StartIdle() As Boolean
        Return pvStartEngine(AudioEngine_AE.EngineRunMode_ENUM.Idle)
    End Function

    ''' <summary>
    ''' Idle mode is wanted when the global AlwaysOn setting is on, or when any audio channel has
    ''' the VST instrument flag in its InputDeviceID or has Record on. The engine is started idle
    ''' only if it is not playing or recording, and an idle engine is stopped once nothing needs it.
    ''' </summary>
    Public Function StartStopIdleIfNecessary() As Boolean
        Dim StartIdle As Boolean = False
        If GlobalSettings.Engine.AlwaysOn Then StartIdle = True
        For Each AC As AudioChannel In Me.AudioChannels
            If (AC.InputDeviceID And Project_Audio.VstInstrumentFlag) <> 0 Then
                StartIdle = True
                Exit For
            End If
            If AC.Record Then
                StartIdle = True
                Exit For
            End If
        Next

        If StartIdle Then
            If Me.IsPlayingOrRecording = False Then
                Me.StartIdle()
            End If
        Else
            If Me.AudioEngine.IsRunning And Me.AudioEngine.CurrentRunMode = AudioEngine_AE.EngineRunMode_ENUM.Idle Then
                Me.StopEngine()
            End If
        End If

    End Function


    ' PLAYBACK
    Public Function StartPlayback() As Boolean
        Return pvStartEngine(AudioEngine_AE.EngineRunMode_ENUM.Playback)
    End Function


    ''' <summary>
    ''' During playback this is a punch-in: the running engine switches mode in place and reuses the
    ''' file writers built when playback started. Otherwise the VU meters are reset and the engine
    ''' makes a full start in Recording mode.
    ''' </summary>
    Public Function StartRecording() As Boolean

        If IsPlaying Then

            'Record while playback - set tracks mute properly!!!!
            Me.Util.UpdateChannelsMute(True, True, Settings.RecordMode)
            Me.AudioEngine.ChangeMode(AudioEngine_AE.EngineRunMode_ENUM.Recording)
            Me.AudioEngine.RecorderOBJ.StartRecording()
            ' RecordedEvents is not cleared on a punch-in, so takes from earlier punch-ins in the
            ' same playback stay and are told apart by their RecordingCounter.
            StartRecording_SaveNewEventData()
            RaiseEvent evStartRecording(Cursor)
            Return True

        Else

            'Reset VU metering
            For Each AC As AudioChannel In Me.AudioChannels
                ' Input channels set to record have their VU meters taken out of always-output
                ' mode before the engine starts.
                If AC.Type = Main.AudioChannel.AudioChannelType.Input And AC.Record Then
                    AC.VU_Meter_AlwaysOutputMode = False
                End If
            Next

            Return pvStartEngine(AudioEngine_AE.EngineRunMode_ENUM.Recording)

        End If

    End Function

    ''' <summary>
    ''' Opens one take per input channel that is recording and has a positive InputDeviceID,
    ''' starting at the cursor position. The file path comes from the writer that
    ''' pvInitAudioEngineRecorder assigned to that channel.
    ''' </summary>
    Private Sub StartRecording_SaveNewEventData()
        Dim Pos As Double = Cursor.Position

        Dim AC As AudioChannel
        For Each AC In Me.AudioChannels
            If AC.Type = Main.AudioChannel.AudioChannelType.Input And AC.Record And AC.InputDeviceID > 0 Then
                Dim NE As New RecordedEventData

                NE.FilePath = Me.AudioEngine.RecorderOBJ.GetFileWriter(AC.FileWriterID).FilePath
                NE.ChannelID = AC.ID
                NE.StartBeatN = Pos

                RecordedEvents.Add(NE)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Common start path for Idle, Playback and Recording. It initializes the engine at the
    ''' cursor's sample. For non-idle modes it also rebuilds the recorder, notifies channels, starts
    ''' the cursor timer, clears old takes, updates mutes and optionally opens takes. It then starts
    ''' the engine.
    ''' </summary>
    Private Function pvStartEngine(ByVal Mode As AudioEngine_AE.EngineRunMode_ENUM) As Boolean
        ' Refuses to start while the engine is already playing or recording.
        If Me.IsPlayingOrRecording Then Return False
        EngineStalled = False

        'Stop idle engine
        If Me.IsIdle Then
            If Mode = AudioEngine_AE.EngineRunMode_ENUM.Idle Then
                Return True
            Else
                Me.AudioEngine.Stop()
                Me.AudioEngine.Free(True, True)
            End If
        End If

        ' Also frees an engine that is initialized but not running, such as the one Activate
        ' initializes without starting.
        If Me.AudioEngine.Initialized Then Me.AudioEngine.Free(True, True)

        Dim Sample As Long
        Playback_TempoMap = 0
        With Me.AudioEngine.MidiClock
            Sample = .GetSample_From_BeatN(Cursor.Position, 0)
        End With

        'Init engine
        If Not Me.AudioEngine.Init(Mode, Sample) Then Return False

        ' Idle mode skips the recorder, channel notifications, the timer and mute handling.
        If Mode = AudioEngine_AE.EngineRunMode_ENUM.Idle Then
            GoTo StartEngine
        End If

        ' Remembered so that StopPlayback can jump the cursor back to where playback began.
        PlaybackStartSample = Sample

        'Init recorder 
        pvInitAudioEngineRecorder()

        RaiseEvent evStartPlayback(Cursor)

        For Each AC As AudioChannel In Me.AudioChannels
            AC.RaiseEvent_StartPlayback()
        Next

        For Each M As MidiChannel In Me.MidiChannels
            M.RaiseEvent_StartPlayback()
        Next

        PlaybackTimer.Change(0, 100)
        ' Old takes are cleared only after the recorder is rebuilt and before any new take is
        ' opened.
        pvClearRecordingData()

        Me.Util.UpdateChannelsMute(Mode = AudioEngine_AE.EngineRunMode_ENUM.Recording, Mode = AudioEngine_AE.EngineRunMode_ENUM.Recording, Settings.RecordMode)

        If Mode = AudioEngine_AE.EngineRunMode_ENUM.Recording Then
            Me.AudioEngine.RecorderOBJ.StartRecording()
            StartRecording_SaveNewEventData()
            RaiseEvent evStartRecording(Cursor)

        End If

        ' The recorder is started in both Playback and Recording mode; only
        ' RecorderOBJ.StartRecording depends on the mode.
        Me.AudioEngine.RecorderOBJ.Start()


StartEngine:
        ' The video object is told about playback only for non-idle modes. The result is the
        ' engine's Start result.
        If Me.AudioEngine.Start() Then
            'Engine started
            If Mode <> AudioEngine_AE.EngineRunMode_ENUM.Idle Then
                RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.PlaybackStart, Nothing)
            End If
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The static flag makes a second call that arrives while one is still running return at once.
    ''' </summary>
    Public Sub StopRecording()
        Static StopRecordingBusy As Boolean = False

        If Not StopRecordingBusy Then
            StopRecordingBusy = True
        Else
            Return
        End If

        If Me.IsRecording Then
            'engine is running in recording mode - change mode to playback.
            ' First wait for one sample and change mode
            Dim op As Long = Me.AudioEngine.PlaybackSamplePos
            ' Busy-waits until the engine's playback position moves past the value read just
            ' before, so the mode change happens after the engine has processed at least one more
            ' block.
            Do While Me.AudioEngine.PlaybackSamplePos = op : Thread.Sleep(1) : Loop
            Me.AudioEngine.ChangeMode(AudioEngine_AE.EngineRunMode_ENUM.Playback)

            'Stop the recorder
            Me.AudioEngine.RecorderOBJ.StopRecording()
            Me.Util.UpdateChannelsMute(False, True, Settings.RecordMode)

            ' The counter advances after each take. Closed takes are tagged with the previous
            ' value, which is the number used in their file names; for example, files named Rec 3
            ' get RecordingCounter 3 while the counter becomes 4.
            Settings.RecordingCounter += 1

            Dim EndBeatN As Double = Cursor.Position
            Dim NE As RecordedEventData
            For Each NE In RecordedEvents
                If NE.Open Then
                    NE.EndBeatN = EndBeatN
                    NE.Open = False
                    NE.RecordingCounter = Settings.RecordingCounter - 1
                End If
            Next

            Dim AC As AudioChannel
            ' Writers get fresh file names carrying the new counter, ready for the next punch-in.
            ' The finished takes keep their old paths in RecordedEventData.
            For Each AC In Me.AudioChannels
                If AC.Type = Main.AudioChannel.AudioChannelType.Input And AC.Record And AC.InputDeviceID > 0 Then
                    ' Input channel with recording ON
                    Me.AudioEngine.RecorderOBJ.GetFileWriter(AC.FileWriterID).FilePath = Me.Util_GetRecordFileName(AC, Paths.AudioPath, Me.AudioEngine.RecorderOBJ.FileWriters)
                End If
            Next
            RaiseEvent evStopRecording(Cursor)
        End If
        StopRecordingBusy = False

    End Sub

    ' Recording - event data
    Private RecordedEvents As New Generic.List(Of RecordedEventData)

    Private Sub pvClearRecordingData()
        Me.RecordedEvents.Clear()
    End Sub

    ''' <summary>
    ''' Replaces the recorder and throws if the new one fails to initialize. For each input channel
    ''' that is recording and has a positive InputDeviceID, the first input in Normal mode gets a
    ''' file writer, and the channel stores that writer's RecorderID for later lookups.
    ''' </summary>
    Private Sub pvInitAudioEngineRecorder()

        If Me.AudioEngine.RecorderOBJ IsNot Nothing Then Me.AudioEngine.RecorderOBJ.Free()

        Me.AudioEngine.RecorderOBJ = New AudioEngine.Recorder
        If Not Me.AudioEngine.RecorderOBJ.Init(Me.AudioEngine) Then
            Throw New Exception("Error initializing Recorder")
        End If

        For Each AC As AudioChannel In Me.AudioChannels
            If AC.Type = Main.AudioChannel.AudioChannelType.Input And AC.Record And AC.InputDeviceID > 0 Then
                ' Input channel with recording ON
                Dim DF As AudioEngine.DataFlow_ParentClass
                For Each DF In AC.AudioEngineChannel.Inputs
                    If DF.DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.Normal Then
                        ' Found normal wav input channel
                        Dim FW As New FileWriter
                        FW.TotalChannels = 1
                        ' A writer is mono unless the channel's InputDeviceID carries the stereo
                        ' flag.
                        If (AC.InputDeviceID And Project_Audio.StereoFlag) <> 0 Then
                            FW.TotalChannels = 2
                        End If
                        ' Names are checked against writers already added in this pass, so two
                        ' channels with the same name get different files.
                        FW.FilePath = Me.Util_GetRecordFileName(AC, Paths.AudioPath, Me.AudioEngine.RecorderOBJ.FileWriters)

                        FW.Init(0, AudioEngine_AE.ASIO_BufferSize, 0, False)
                        FW.InputObj = DF
                        FW.InputDeviceLatencyMS = 0
                        ' Record latency is taken from the first device when the input is a device
                        ' input with one set; otherwise it stays 0.
                        Dim DIN As AudioEngine.DeviceInput = TryCast(DF, AudioEngine.DeviceInput)
                        If DIN IsNot Nothing Then
                            If DIN.DeviceIDs(0) IsNot Nothing Then
                                FW.InputDeviceLatencyMS = DIN.DeviceIDs(0).WDM_RecordLatencyMS
                            End If
                        End If

                        Me.AudioEngine.RecorderOBJ.AddWriter(FW)
                        AC.FileWriterID = FW.RecorderID

                        Exit For
                    End If
                Next
            End If

        Next

    End Sub

    ''' <summary>
    ''' Builds a file name from the channel name, " - Rec ", the recording counter and a timestamp;
    ''' month and day are not zero-padded, while the hour and minute are. For example, channel Vox,
    ''' counter 2, at 09:07 gives Vox - Rec 2 &lt;year&gt;-&lt;month&gt;-&lt;day&gt; 0907.wav in
    ''' audioPath.
    ''' </summary>
    Private Function Util_GetRecordFileName(ByVal Chn As AudioChannel, ByVal audioPath As String, ByVal fileWriters As List(Of FileWriter)) As String
        Dim dtpos As DateTime = Date.Now

        Dim dt As String
        dt = dtpos.Year & "-" & dtpos.Month & "-" & dtpos.Day
        dt &= " " & Format(dtpos.Hour, "00") & Format(dtpos.Minute, "00")

        Dim FN, FE As String
        Dim FNA As Integer
        FN = Chn.ChannelName & " - Rec " & Settings.RecordingCounter & " " & dt
        FE = ".wav"

        'Make file name but make sure there is no file with same name and also wav file with that name is not open in recorder
        FNA = 0
        ' FNA records why the plain name is taken: 1 for a file on disk, 2 for a name already used
        ' by a writer.
        If IO.File.Exists(audioPath & "\" & FN & FE) Then
            FNA = 1
        Else
            For Each FW As FileWriter In fileWriters
                If StrComp(FW.FilePath, audioPath & "\" & FN & FE, CompareMethod.Text) = 0 Then
                    FNA = 2
                    Exit For
                End If
            Next
        End If

        If FNA <> 0 Then
            'Exists - Rename it
            Dim i As Integer
            Dim DN As String
            ' Tries suffixes (2), (3) and so on up to (10000), and takes the first one that is
            ' neither on disk nor used by a writer. For example, if Vox - Rec 2 ... 0907.wav and
            ' the same name with (2) are both taken, the result uses (3).
            For i = 2 To 10000
                DN = "(" & i & ")"
                If FNA = 0 Then
                    If Not IO.File.Exists(audioPath & "\" & FN & DN & FE) Then
                        FN = FN & DN
                        Exit For
                    Else
                        Continue For
                    End If
                End If
                Dim Exists As Boolean = IO.File.Exists(audioPath & "\" & FN & DN & FE)
                For Each FW As FileWriter In fileWriters
                    If StrComp(FW.FilePath, audioPath & "\" & FN & DN & FE, CompareMethod.Text) = 0 Then
                        Exists = True
                        Exit For
                    End If
                Next
                If Not Exists Then
                    FN = FN & DN
                    Exit For
                End If
            Next

        End If

        Return audioPath & "\" & FN & FE


    End Function

    ''' <summary>
    ''' Turns finished takes into audio events. Consecutive takes with the same RecordingCounter
    ''' share one undo entry, which is committed when the counter changes or at the end. Each
    ''' channel's event list is locked once while its takes are added, and unlocked and redrawn
    ''' afterwards.
    ''' </summary>
    Private Sub pvProcessRecordingData()
        Dim LastRecording As Integer = -1
        Dim un As UndoClass
        Dim WE As AudioEngine.WaveEventClass
        Dim AudFi As AudioEngine.AudioFileInfo
        Dim AC As AudioChannel
        Dim EndSample As Long
        Dim s As UndoState.EventsCopy
        Dim LockedIDs As New List(Of Long)

        Dim Rec As RecordedEventData
        For Each Rec In RecordedEvents
            ' Relies on RecordedEvents being grouped by counter, which holds because takes are
            ' appended take by take as they are recorded.
            If Rec.RecordingCounter <> LastRecording Then
                If un IsNot Nothing AndAlso un.States.Count > 0 Then Undo.AddUndo(un)
                un = New UndoClass
                un.ChannelID = 0
                un.UndoType = UndoState.UndoStateTypeENUM.Events
                un.Title = "recording " & Rec.RecordingCounter
                LastRecording = Rec.RecordingCounter
            End If

            'Add the event to UNDO
            AudFi = New AudioEngine.AudioFileInfo(Rec.FilePath)
            ' A take whose file is not a valid audio file adds neither an event nor an undo state.
            If AudFi.Valid Then

                AC = Me.AudioChannel(Rec.ChannelID)

                ''''''''''''ADD UNDO

                s = New UndoState.EventsCopy
                ' The channel's events are saved to undo before they are changed, once per take.
                s.SaveState(Me, AC.ID)
                un.States.Add(s)
                ''''''''''''ADD UNDO


                If Not LockedIDs.Contains(AC.ID) Then
                    LockedIDs.Add(AC.ID)
                    AC.AudioEngineEvents.LockEventList()
                End If

                ' End sample = file length in samples + start sample. For example, if SampleRate
                ' were 44100, a 1.5 s file starting at sample 88200 ends at 66150 + 88200 =
                ' 154350, and that sample is converted back to a beat.
                EndSample = (AudFi.FileLengthSecs * AudioEngine_AE.SampleRate) + Me.AudioEngine.MidiClock.GetSample_From_BeatN(Rec.StartBeatN, 0)
                Dim EndBeatN As Double = Me.AudioEngine.MidiClock.GetBeatN_From_Sample(EndSample, 0)

                ' Outside Overlap mode, existing events between the take's start and end beats are
                ' removed before the new event is added.
                If Settings.RecordMode <> Main.Project_Settings.RecordModeENUM.Overlap Then Me.Edit.Events.Brush_RemoveEvents(Rec.ChannelID, Rec.StartBeatN, EndBeatN)

                WE = Me.Edit.Events.AddAudioEvent(Rec.ChannelID, Rec.StartBeatN, AudFi, False)
                WE.Title = "Record " & Rec.RecordingCounter
            Else
                ' Delete event - no file - do not add any events from here
            End If
        Next

        ' Unlock runs once per channel that was locked for a take, after all takes are added,
        ' and only those channels are redrawn.
        For Each AC In Me.AudioChannels
            ' Only input channels are checked, which covers every locked channel because takes
            ' come only from input channels.
            If AC.Type = Main.AudioChannel.AudioChannelType.Input Then

                If LockedIDs.Contains(AC.ID) Then
                    AC.AudioEngineEvents.UnLockEventList()
                    RaiseEvent_UpdateEventsView(Me, AC.ID)
                End If

            End If
        Next

        ' The last group is committed here, and the project length is announced only if that group
        ' holds at least one state.
        If un IsNot Nothing AndAlso un.States.Count > 0 Then
            Undo.AddUndo(un)
            RaiseEvent ProjectLengthChanged(Me)
        End If

    End Sub

    ''' <summary>
    ''' Engine sample at which the last non-idle start began; it is used for the jump back after
    ''' stopping.
    ''' </summary>
    Private PlaybackStartSample As Long


#End Region

#Region "Playback/Recording - Stop"

    ' PLAY STOP
    Public Sub StopPlayback(ByVal HoldPosition As Boolean)
        ' Does nothing unless playing or recording. The timer is stopped under the tick lock
        ' before the engine stops, so no tick reads a freed engine while the stop runs.
        If Not Me.IsPlayingOrRecording Then Exit Sub

        SyncLock PlaybackTimer_Lock
            PlaybackTimer.Change(Timeout.Infinite, 100)
        End SyncLock
        StopEngine()

        RaiseEvent evStopPlayback(Cursor)
        RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.PlaybackStop, Nothing)

        ' Takes are processed after the engine stops, so their files are complete when
        ' AudioFileInfo reads them.
        pvProcessRecordingData()

        ' Jumps back only when the project setting asks for it and the caller did not pass
        ' HoldPosition; the position is converted with tempo map 0.
        If Settings.JumpBackAfterPlayback And HoldPosition = False Then
            Me.Cursor.SetPosition(Me.AudioEngine.MidiClock.GetBeatN_From_Sample(PlaybackStartSample, 0))
        End If


    End Sub

    ' Stop Engine
    Public Sub StopEngine()
        ' Does nothing when the engine is not running. Otherwise it stops and frees the engine and
        ' then tells every audio and MIDI channel that playback stopped.
        If Me.AudioEngine.IsRunning Then
            Me.AudioEngine.Stop()
            Me.AudioEngine.Free(True, True)

            ' Raise Engine stop event for the channels
            For Each AC As AudioChannel In Me.AudioChannels
                AC.RaiseEvent_StopPlayback()
            Next

            For Each M As MidiChannel In Me.MidiChannels
                M.RaiseEvent_StopPlayback()
            Next

        End If

    End Sub

#End Region

    ''' <summary>
    ''' StopEngine gets -1; any other message returns 0, the default for an Integer function with no
    ''' Return.
    ''' </summary>
    Public Function MessageToHost(ByVal Message As AudioEngine_AE.MessageToHostENUM) As Integer
        Select Case Message
            Case AudioEngine_AE.MessageToHostENUM.StopEngine
                Return -1
        End Select
    End Function

#End Region

#Region "Settings"

#End Region

End Class
