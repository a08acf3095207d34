' Project-level helpers that work on the ProjectClass passed to the constructor. They find events
' and automation by ID across audio and MIDI channels, copy settings, events, automation and sends
' between channels, and push mute and solo flags to the engine. They also save and load effect
' chains, format bar|beat captions, remove unused audio and snapshot files, and import a video
' through the external VideoTools program. Channels are reached through Project.Channel and then
' told apart with TypeOf checks, and copied events, automations and points take new IDs from
' Project.IDCounter. CleanUp builds on GetUsedAudioFiles and CleanUp_VideoSnaps, and clears undo
' history when either removes a file.
Imports System.IO
Imports System.Threading

Public Class Project_Util
  ''' <summary>
  ''' Set once by the constructor; every instance method reads channels, paths, IDs and undo through
  ''' it, so none works before construction.
  ''' </summary>
  Private Project As ProjectClass

#Region "External object searching code"
  ''' <summary>
  ''' Each event in the list gets the value read from Project.IDCounter at that moment; the list
  ''' itself is not reordered or added to.
  ''' </summary>
  Public Sub AssignIDsToMidiEventList(wList As List(Of AudioEngine.MidiEvent))
    For Each tmpEvent In wList
      tmpEvent.ID = Project.IDCounter
    Next
  End Sub

  ''' <summary>
  ''' Searches every channel by passing a channel hint of 0, then reports the event's Selected flag;
  ''' unlike FindEvent, a missing ID or an event that is neither a wave nor a MIDI event throws
  ''' instead of returning a value.
  ''' </summary>
  Public Function IsEventSelected(ID As Long) As Boolean
    Dim FoundEvent = FindEvent(ID, 0L)
    If FoundEvent IsNot Nothing Then
      If TypeOf FoundEvent Is AudioEngine.WaveEventClass Then : Return CType(FoundEvent, AudioEngine.WaveEventClass).Selected
      ElseIf TypeOf FoundEvent Is AudioEngine.MidiEvent Then : Return CType(FoundEvent, AudioEngine.MidiEvent).Selected
      Else : Throw New Exception("IsEventSelected - Unsupported event type")
      End If
    Else : Throw New Exception("IsEventSelected - Event not found: " & CStr(ID))
    End If
  End Function

  ''' <summary>
  ''' Linear scan returning the first event with a matching ID, or Nothing; it is shared, so it
  ''' needs no project instance.
  ''' </summary>
  Public Shared Function FindMidiEventInList(EventID As Long, wList As List(Of AudioEngine.MidiEvent)) As AudioEngine.MidiEvent
    For Each tmpEVent In wList
      If tmpEVent.ID = EventID Then Return tmpEVent
    Next
    Return Nothing
  End Function

  Public Function FindEvent(EventID As Long, ByRef ChannelID As Long) As Object
    Dim FoundEvent As Object = Nothing, AudioEV As AudioEngine.WaveEventClass = Nothing
    Dim Chan As Object = Nothing
    'Get event from channel
    If ChannelID <> 0 Then
      Chan = Project.Channel(ChannelID)
      If Chan IsNot Nothing Then
        Dim EventsObj As AudioEngine.iEventsCommonFunctions
        If TypeOf Chan Is AudioChannel Then : EventsObj = CType(Chan, AudioChannel).AudioEngineEvents
        Else : EventsObj = CType(Chan, MidiChannel).AudioEngineEvents
        End If
        FoundEvent = EventsObj.GetEvent(EventID)
        ' A hit on the hinted channel returns without touching ChannelID, which already names the
        ' right channel; a miss falls through to the full search.
        If FoundEvent IsNot Nothing Then Return FoundEvent
      End If
    End If
    'Search all audio tracks
    For Each aChan In Project.AudioChannels
      ' Only input-type audio channels are searched in the fallback; other audio channel types are
      ' skipped.
      If aChan.Type = AudioChannel.AudioChannelType.Input Then
        AudioEV = CType(aChan.AudioEngineEvents.GetEvent(EventID), AudioEngine.WaveEventClass)
        If AudioEV IsNot Nothing Then
          ' ChannelID is ByRef, so the caller learns where the event lives, e.g. a call with 0
          ' that finds the event on audio channel 7 leaves ChannelID = 7.
          ChannelID = aChan.ID
          Return AudioEV
        End If
      End If
    Next
    'Search all midi tracks
    For Each tmpMidiChan In Project.MidiChannels
      Dim TmpVar As AudioEngine.MidiEvent = CType(tmpMidiChan.AudioEngineEvents.GetEvent(EventID), AudioEngine.MidiEvent)
      If TmpVar IsNot Nothing Then
        ChannelID = tmpMidiChan.ID
        Return TmpVar
      End If
    Next
    ' Nothing means no searched channel holds the ID; ChannelID then keeps whatever value was
    ' passed in.
    Return Nothing
  End Function
#End Region

  Public Sub New(wProject As ProjectClass)
    Project = wProject
  End Sub

#Region "External object manipulation code"
  ''' <summary>
  ''' The project length is the largest ChannelLength over all channels, e.g. channels of 12.5 and
  ''' 30 give 30; with no channels it is 0.
  ''' </summary>
  Public Function GetProjectLength() As Double
    Dim BaseChannels = Project.Channels, TmpLoc As Double = 0
    For Each tmpobj In BaseChannels
      ' Each channel is cast to ChannelParentClass to reach its events object through the common
      ' events interface, so audio and MIDI channels are measured alike.
      Dim FinalTmpChan As AudioEngine.iEventsCommonFunctions = CType(CType(tmpobj, ChannelParentClass).EventsObj, AudioEngine.iEventsCommonFunctions)
      Dim ChannelLen = FinalTmpChan.ChannelLength
      If ChannelLen > TmpLoc Then TmpLoc = ChannelLen
    Next
    Return TmpLoc
  End Function

  ''' <summary>
  ''' Looks only in the automation list of the given channel, so an ID that lives on another channel
  ''' yields Nothing, as does a channel of neither type.
  ''' </summary>
  Public Function GetAutomationObj(ChannelID As Long, ObjectID As Long) As AudioEngine.AutomationClass
    Dim Chan = Project.Channel(ChannelID)
    If TypeOf Chan Is AudioChannel Then
      Dim AudChan As AudioChannel = CType(Chan, AudioChannel)
      For Each autoItem In AudChan.Automation
        If autoItem.ID = ObjectID Then Return autoItem
      Next
    ElseIf TypeOf Chan Is MidiChannel Then
      Dim midiChan As MidiChannel = CType(Chan, MidiChannel)
      For Each autoItem In midiChan.Automation
        If autoItem.ID = ObjectID Then Return autoItem
      Next
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Gives Nothing when the channel is neither an audio nor a MIDI channel.
  ''' </summary>
  Public Function GetChannelAutomationList(ChannelID As Long) As List(Of AudioEngine.AutomationClass)
    Dim tmpObj = Project.Channel(ChannelID)
    If TypeOf tmpObj Is AudioChannel Then
      Dim tmpAudChan As AudioChannel = CType(tmpObj, AudioChannel)
      Return tmpAudChan.Automation
    ElseIf TypeOf tmpObj Is MidiChannel Then
      Dim tmpMidiChan As MidiChannel = CType(tmpObj, MidiChannel)
      Return tmpMidiChan.Automation
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Stops at the first selected event; channels of other types report False.
  ''' </summary>
  Public Function ChannelHasSelectedEvents(ChannelID As Long) As Boolean
    Dim tmpObj = Project.Channel(ChannelID)
    If TypeOf tmpObj Is AudioChannel Then
      Dim tmpAudChan As AudioChannel = CType(tmpObj, AudioChannel)
      For Each evnt In tmpAudChan.AudioEngineEvents.EventsList
        If evnt.Selected Then Return True
      Next
    ElseIf TypeOf tmpObj Is MidiChannel Then
      Dim tmpMidiChan As MidiChannel = CType(tmpObj, MidiChannel)
      For Each evnt In tmpMidiChan.AudioEngineEvents.MidiEvents
        If evnt.Selected Then Return True
      Next
    End If
    Return False
  End Function

  ''' <summary>
  ''' Paths are lower-cased so CleanUp can compare them without regard to case; a file used by
  ''' several events appears once per event.
  ''' </summary>
  Public Function GetUsedAudioFiles() As List(Of String)
    Dim tmpW As New List(Of String)
    For Each audChan In Project.AudioChannels
      For Each tmpEvent In audChan.AudioEngineEvents.EventsList
        tmpW.Add(LCase(tmpEvent.FilePath))
      Next
    Next
    Return tmpW
  End Function

  ''' <summary>
  ''' Deletes every file in the project audio folder that no audio event refers to, then the stale
  ''' video snapshots; the optional form only receives progress text.
  ''' </summary>
  Public Sub CleanUp(UpdateDialog As Boolean, Optional wForm As frmCleanUp = Nothing)
    Dim FilesInDir() As String = Directory.GetFiles(Project.Paths.AudioPath)
    Dim UsedFiles As List(Of String) = GetUsedAudioFiles()
    Dim UnUsedFiles As New List(Of String)
    If FilesInDir Is Nothing Then Exit Sub
    Dim FilesDeleted As Boolean = False
    For I = 0 To FilesInDir.Count - 1
      ' Paths are compared lower-cased and in full, rebuilt the way events name their files
      ' (AudioPath & "\" & name): under Mono GetFiles joins the name with "/".
      Dim Actual As String = LCase(Project.Paths.AudioPath & "\" & Path.GetFileName(FilesInDir(I)))
      Dim Used As Boolean = False
      For Each tmpStr In UsedFiles
        If tmpStr = Actual Then Used = True : Exit For
      Next
      ' The file is sent away under its own name: a lower-cased path finds no file where names
      ' keep their case.
      If Not Used Then UnUsedFiles.Add(FilesInDir(I))
    Next
    ' TotalJobs is the 1-based number shown in the dialog and only advances while the dialog is
    ' being updated.
    Dim TotalJobs As Integer = 1
    For Each tmpfile In UnUsedFiles
      If UpdateDialog AndAlso wForm IsNot Nothing Then
        wForm.Label2.Text = "File: " & TotalJobs & "/" & UnUsedFiles.Count
        wForm.Label1.Text = tmpfile
        TotalJobs += 1
        ' DoEvents lets the dialog repaint between deletions.
        Application.DoEvents()
      End If
      Try
        ' Files go to the recycle bin. A failed delete is skipped and does not count toward
        ' FilesDeleted. (FileIO.FileSystem itself: Mono's My.Computer.FileSystem.DeleteFile
        ' deletes folders only.)
        FileIO.FileSystem.DeleteFile(tmpfile, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
        FilesDeleted = True
      Catch ex As Exception
      End Try
    Next
    ' Or evaluates both sides, so the snapshot cleanup runs even when no audio file was removed.
    FilesDeleted = FilesDeleted Or CleanUp_VideoSnaps(UpdateDialog, wForm)
    ' Any successful deletion, audio file or snapshot, clears the whole undo history.
    If FilesDeleted Then Project.Undo.ClearAllUndo()
  End Sub
#End Region

#Region "Channel manipulation code"
  ''' <summary>
  ''' Only audio and MIDI channels are touched; any other object in Channels keeps its selection.
  ''' </summary>
  Public Sub ClearChannelSelection()
    For Each tmpChanObj In Project.Channels
      If TypeOf tmpChanObj Is AudioChannel Then
        CType(tmpChanObj, AudioChannel).Selected = False
      ElseIf TypeOf tmpChanObj Is MidiChannel Then
        CType(tmpChanObj, MidiChannel).Selected = False
      End If
    Next
  End Sub

  ''' <summary>
  ''' True as soon as one audio channel is armed for recording; MIDI channels are not considered.
  ''' </summary>
  Public Function RecordReadyEnabled() As Boolean
    For Each tmpChanObj In Project.Channels
      If TypeOf tmpChanObj Is AudioChannel AndAlso CType(tmpChanObj, AudioChannel).Record Then Return True
    Next
    Return False
  End Function

  ''' <summary>
  ''' Copies mixer and input/output settings one by one; events, automation and sends are copied by
  ''' the separate Copy methods below, and height goes through SetHeight.
  ''' </summary>
  Public Sub CopyChannelProperties(SrcChannel As AudioChannel, DestChannel As AudioChannel)
    DestChannel.ChannelName = SrcChannel.ChannelName
    DestChannel.EditMode = SrcChannel.EditMode
    DestChannel.Enabled = SrcChannel.Enabled
    DestChannel.EventsColorRGB = SrcChannel.EventsColorRGB
    DestChannel.SetHeight(SrcChannel.HeightPixels)
    DestChannel.InputDeviceVSTChannel = SrcChannel.InputDeviceVSTChannel
    DestChannel.InputDeviceID = SrcChannel.InputDeviceID
    DestChannel.MonitorInput = SrcChannel.MonitorInput
    DestChannel.Mute = SrcChannel.Mute
    DestChannel.OutputDeviceID = SrcChannel.OutputDeviceID
    DestChannel.Pan = SrcChannel.Pan
    DestChannel.PhaseInvert = SrcChannel.PhaseInvert
    DestChannel.Record = SrcChannel.Record
    DestChannel.ShowRecordButton = SrcChannel.ShowRecordButton
    DestChannel.Solo = SrcChannel.Solo
    DestChannel.Trim = SrcChannel.Trim
    DestChannel.VoiceRemoval = SrcChannel.VoiceRemoval
    DestChannel.Volume = SrcChannel.Volume
  End Sub

  ''' <summary>
  ''' Only an audio source is handled; for any other channel type nothing is copied. The destination
  ''' must be an audio channel, since it is fetched with Project.AudioChannel.
  ''' </summary>
  Public Sub CopyChannelEvents(SrcChannelID As Long, DestChannelID As Long)
    Dim tmpSrcChan As Object = Project.Channel(SrcChannelID)
    If TypeOf tmpSrcChan Is AudioChannel Then
      Dim srcAudioChan As AudioChannel = CType(tmpSrcChan, AudioChannel)
      Dim destAudioChan As AudioChannel = Project.AudioChannel(DestChannelID)
      ' The destination event list stays locked while the clones are added and is unlocked once
      ' after the loop; the source list is not locked.
      destAudioChan.AudioEngineEvents.LockEventList()
      For Each tmpEvent In srcAudioChan.AudioEngineEvents.EventsList
        Dim tmpEvent2 As AudioEngine.WaveEventClass = CType(tmpEvent.Clone(), AudioEngine.WaveEventClass)
        ' Each clone gets a fresh ID from Project.IDCounter, so lookups such as FindEvent tell the
        ' copy and the original apart.
        tmpEvent2.ID = Project.IDCounter
        destAudioChan.AudioEngineEvents.AddEvent(tmpEvent2)
      Next
      destAudioChan.AudioEngineEvents.UnLockEventList()
    End If
  End Sub

  ''' <summary>
  ''' The source channel decides the branch: anything that is not an AudioChannel is taken as MIDI,
  ''' and the destination is cast to the same type, so both IDs must name channels of one kind.
  ''' </summary>
  Public Sub CopyChannelAutomation(SrcChannelID As Long, DestChannelID As Long)
    Dim tmpSrcChan As Object = Project.Channel(SrcChannelID)
    Dim SrcAutomation As List(Of AudioEngine.AutomationClass)
    Dim IsAudioChannel As Boolean = False
    Dim DestAudioChannel As AudioChannel = Nothing
    Dim DestMidiChannel As MidiChannel = Nothing
    If TypeOf tmpSrcChan Is AudioChannel Then
      DestAudioChannel = CType(Project.Channel(DestChannelID), AudioChannel)
      SrcAutomation = CType(tmpSrcChan, AudioChannel).Automation
      IsAudioChannel = True
    Else
      DestMidiChannel = CType(Project.Channel(DestChannelID), MidiChannel)
      SrcAutomation = CType(tmpSrcChan, MidiChannel).Automation
    End If
    For Each autoItem In SrcAutomation
      Dim autoItem2 As AudioEngine.AutomationClass = CType(autoItem.Clone(), AudioEngine.AutomationClass)
      ' The clone and each of its points get fresh IDs, so GetAutomationObj finds the copy and the
      ' original separately.
      autoItem2.ID = Project.IDCounter
      For Each tmpPoint In autoItem2.Points
        tmpPoint.ID = Project.IDCounter
      Next
      If IsAudioChannel Then
        DestAudioChannel.AudioEngineChannel.Automation_Add(autoItem2)
      Else
        DestMidiChannel.AudioEngineChannel.Automation_Add(autoItem2)
      End If
      ' UnLockEventList is called on the clone after it has been handed to the engine channel.
      autoItem2.UnLockEventList()
    Next
  End Sub

  ''' <summary>
  ''' Both channels are cast to AudioChannel, so this applies to audio channels only. Each cloned
  ''' send is appended and its auxiliary connector requested with the third argument True; sorting
  ''' and the aux update event come once, after the loop.
  ''' </summary>
  Public Sub CopyChannelSends(SrcChannelID As Long, DestChannelID As Long)
    Dim SrcChan As AudioChannel = CType(Project.Channel(SrcChannelID), AudioChannel)
    Dim DestChan As AudioChannel = CType(Project.Channel(DestChannelID), AudioChannel)
    For Each tmpSend In SrcChan.Sends
      Dim tmpSend2 As SendClass = CType(tmpSend.Clone(), SendClass)
      DestChan.Sends.Add(tmpSend2)
      Project.Audio.GetAuxiliarConnector(DestChan, tmpSend2.AuxID, True)
    Next
    DestChan.Sends.Sort()
    DestChan.RaiseEvent_UpdateAllAux()
  End Sub

  ''' <summary>
  ''' Pushes the user's mute and solo flags down to the engine channels; the result depends on
  ''' whether any channel, audio or MIDI, is soloed.
  ''' </summary>
  Public Sub UpdateChannelsMute(Recording As Boolean, Playing As Boolean, RecordMode As Project_Settings.RecordModeENUM)
    If Not IsSoloEnabled() Then
      For Each tmpChan In Project.AudioChannels
        ' Without solo, the engine mute mirrors each channel's own Mute flag.
        tmpChan.AudioEngineChannel.Muted = tmpChan.Mute
        ' Under the punch-in condition tested here, a record-armed audio channel is muted
        ' regardless of its Mute flag.
        If Recording And RecordMode = Project_Settings.RecordModeENUM.PunchIn Or RecordMode = Project_Settings.RecordModeENUM.PunchInWithMute Then
          If tmpChan.Record Then tmpChan.AudioEngineChannel.Muted = True
        End If
      Next
      For Each tmpChan In Project.MidiChannels
        tmpChan.AudioEngineChannel.Muted = tmpChan.Mute
      Next
    Else
      ' With solo active, non-soloed input channels are muted, while non-soloed audio channels of
      ' other types keep their current engine mute; soloed audio channels follow their own Mute
      ' and the same punch-in rule.
      For Each tmpChan In Project.AudioChannels
        If Not tmpChan.Solo Then
          If tmpChan.Type = AudioChannel.AudioChannelType.Input Then
            tmpChan.AudioEngineChannel.Muted = True
          End If
        Else
          tmpChan.AudioEngineChannel.Muted = tmpChan.Mute
          If Recording And RecordMode = Project_Settings.RecordModeENUM.PunchIn Or RecordMode = Project_Settings.RecordModeENUM.PunchInWithMute Then
            If tmpChan.Record Then tmpChan.AudioEngineChannel.Muted = True
          End If
        End If
      Next
      ' MIDI channels under solo ignore their Mute flag: soloed ones are unmuted, all others
      ' muted.
      For Each tmpChan In Project.MidiChannels
        If Not tmpChan.Solo Then
          tmpChan.AudioEngineChannel.Muted = True
        Else
          tmpChan.AudioEngineChannel.Muted = False
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' True if any audio or MIDI channel has Solo set.
  ''' </summary>
  Private Function IsSoloEnabled() As Boolean
    For Each tmpChan In Project.AudioChannels
      If tmpChan.Solo Then Return True
    Next
    For Each tmpChan In Project.MidiChannels
      If tmpChan.Solo Then Return True
    Next
    Return False
  End Function

  ''' <summary>
  ''' Picks the colour from the audio-channel colour list that the fewest input channels use;
  ''' channels whose colour is not in the list are not counted.
  ''' </summary>
  Public Function GetNextAudioChannelColor() As Integer
    Dim ColorUsage(GUIControls.ColorSettings.AudioChn_ColorList.Count - 1) As Integer
    For Each audChan In Project.AudioChannels
      If audChan.Type = AudioChannel.AudioChannelType.Input AndAlso GUIControls.ColorSettings.AudioChn_ColorList.Contains(audChan.EventsColorRGB) Then
        ColorUsage(Array.IndexOf(GUIControls.ColorSettings.AudioChn_ColorList, audChan.EventsColorRGB)) += 1
      End If
    Next
    ' 99999 is a start value above any count, and the strict less-than keeps the first index on
    ' ties, e.g. usage 2,1,1 picks index 1.
    Dim MinUsage As Integer = 99999
    Dim BestIndex As Integer = 0
    For I = 0 To ColorUsage.Count - 1
      If ColorUsage(I) < MinUsage Then
        MinUsage = ColorUsage(I)
        BestIndex = I
      End If
    Next
    Return GUIControls.ColorSettings.AudioChn_ColorList(BestIndex)
  End Function
#End Region

#Region "VST Objects"
  ''' <summary>
  ''' Finds an effect in the channel's engine FX list by ObjectID, or Nothing.
  ''' </summary>
  Public Function GetChannelVST(audChannel As AudioChannel, vstID As Long) As AudioEngine.VSTFx
    For Each tmpFX In audChannel.AudioEngineChannel.FXList
      If tmpFX.ObjectID = vstID Then Return tmpFX
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Reads the plugin list written by SaveChannelFX: SavePath.txt holds one plugin path per line,
  ''' and SavePath-N.dat holds the state of the plugin on line N.
  ''' </summary>
  Public Function LoadChannelFX(DestChannelID As Long, SavePath As String) As Boolean
    Dim Txtfile As String = SavePath & ".txt"
    Dim AllLines() As String
    If File.Exists(Txtfile) Then
      Try
        AllLines = File.ReadAllLines(Txtfile)
      Catch ex As Exception
        Return False
      End Try
    Else
      ' A missing or unreadable list file returns False before anything is added to the channel.
      Return False
    End If

    Dim audChannel As AudioChannel = Project.AudioChannel(DestChannelID)
    Dim I As Integer = 0
    For Each tmpStr In AllLines
      If tmpStr <> "" Then
        Dim vstObj As AudioEngine.VSTFx = VSTManager.GetVSTObj(tmpStr, AudioEngine.AE.SampleRate, Project.AudioEngine.MidiClock)
        ' A plugin that fails to load, or whose state fails to load, is reported with a message
        ' box and loading continues with the next line; the function still returns True.
        If vstObj.LoadVST(tmpStr) Then
          audChannel.AddVstToChannel(vstObj, tmpStr, False)
          If Not vstObj.Program_LoadFromFile(SavePath & "-" & I & ".dat") Then MsgBox("Error loading vst status: " & vbCrLf & tmpStr)
        Else
          MsgBox("Error loading vst: " & vbCrLf & tmpStr)
        End If
      End If
      I += 1
    Next
    Return True
  End Function

  ''' <summary>
  ''' Writes the companion files for LoadChannelFX: one SavePath-N.dat per effect in FX list order,
  ''' then SavePath.txt with each effect's DLL path on its own line.
  ''' </summary>
  Public Function SaveChannelFX(ChannelID As Long, SavePath As String) As Boolean
    Dim AudChan As AudioChannel = Project.AudioChannel(ChannelID)
    Dim FxPathList As String = ""
    Dim CurrentId As Integer = 0
    For Each tmpfx In AudChan.AudioEngineChannel.FXList
      FxPathList &= tmpfx.Info.dllPath & vbCrLf
      ' A failed state save returns False at once, before SavePath.txt is written.
      If Not tmpfx.Program_SaveToFile(SavePath & "-" & CurrentId & ".dat") Then Return False
      CurrentId += 1
    Next
    Try
      System.IO.File.WriteAllText(SavePath & ".txt", FxPathList)
    Catch ex As Exception
      Return False
    End Try
    Return True
  End Function
#End Region

#Region "GUI manipulation code"
  ''' <summary>
  ''' Returns an empty string when the ID names neither an audio nor a MIDI channel.
  ''' </summary>
  Public Function GetChannelName(ChannelID As Long) As String
    Dim tmpChan As Object = Project.Channel(ChannelID)
    If TypeOf tmpChan Is AudioChannel Then
      Return CType(tmpChan, AudioChannel).ChannelName
    ElseIf TypeOf tmpChan Is MidiChannel Then
      Return CType(tmpChan, MidiChannel).ChannelName
    End If
    Return ""
  End Function

  ''' <summary>
  ''' Send automations are named after the channel found through DestinationID, which must be an
  ''' audio channel. Types at or above Custom_AudioUnit use the automation's custom name, and any
  ''' other type falls back to its enum name.
  ''' </summary>
  Public Function GetAutomationTitle(Auto As AudioEngine.AutomationClass) As String
    With Auto
      Select Case .AutomationType
        Case AudioEngine.AutomationClass.AutomationType_ENUM.VolumeVelocity : Return "Velocity factor"
        Case AudioEngine.AutomationClass.AutomationType_ENUM.Send_SendLevel
          Dim audChannel As AudioChannel = Project.AudioChannel(Auto.DestinationID)
          Return "Send level [" & audChannel.ChannelName & "]"
        Case AudioEngine.AutomationClass.AutomationType_ENUM.Send_SendPan
          Dim audChannel As AudioChannel = Project.AudioChannel(Auto.DestinationID)
          Return "Send Pan [" & audChannel.ChannelName & "]"
        ' Case clauses are tried in order, so velocity and the two send types are matched before
        ' this range test.
        Case Is >= AudioEngine.AutomationClass.AutomationType_ENUM.Custom_AudioUnit
          Return .CustomName_String
        Case Else : Return .AutomationType.ToString()
      End Select
    End With
  End Function
#End Region

#Region "Wave Cache"
  ''' <summary>
  ''' Removes cache entries, along with their .xml and .dat files on disk, for wave files that no
  ''' audio event uses any more; paths are compared lower-cased.
  ''' </summary>
  Public Sub ClearWaveSnapshotCache()
    Dim tmpSnapshots As New List(Of String)
    For Each tmpChan In Project.AudioChannels
      For Each tmpEvent In tmpChan.AudioEngineEvents.EventsList
        tmpSnapshots.Add(LCase(tmpEvent.FilePath))
      Next
    Next
    Dim NothingRemoved As Boolean

    ' After each removal the For Each is left and the scan starts over, so the collection is never
    ' changed while it is being enumerated; the Do ends after a full pass that removes nothing.
    Do
      NothingRemoved = True
      For Each Tmp In Project.WaveFormSnapshotCache
        If tmpSnapshots.Contains(LCase(Tmp.FilePath)) = False Then
          ' An entry with an empty SnapshotPath has no files to delete but is still removed from
          ' the cache; failed deletes are ignored.
          If Tmp.SnapshotPath <> "" Then
            Try
              System.IO.File.Delete(Tmp.SnapshotPath & ".xml")
            Catch ex As Exception
            End Try
            Try
              System.IO.File.Delete(Tmp.SnapshotPath & ".dat")
            Catch ex As Exception
            End Try
          End If
          Project.WaveFormSnapshotCache.Remove(Tmp)
          NothingRemoved = False
          Exit For
        End If
      Next
    Loop While Not NothingRemoved
  End Sub
#End Region

#Region "Audio Snap"
  ''' <summary>
  ''' Builds a bar|beat|fraction caption for a position given in beats. Time signature events store
  ''' the numerator in Data(0) and the power-of-two exponent of the denominator in Data(1), so a bar
  ''' lasts Data(0)*4/2^Data(1) beats, e.g. 6/8 stored as 6,3 gives 3.
  ''' </summary>
  Public Function GetBarBeatsCaption(ByVal BeatN As Double, ByRef UseBold As Boolean) As String
    Dim tmpTimeEvent As AudioEngine.MidiEvent = Nothing
    Dim tmpTimeEvent2 As AudioEngine.MidiEvent = Nothing
    Dim DistanceBars As Double

    Dim TotalBars As Integer = 0
    ' Whole bars are summed segment by segment between consecutive time signatures, each measured
    ' with the earlier signature; the segment before the first signature counts 4 beats per bar.
    ' The loop stops at the first signature past BeatN.
    For I = 0 To Project.TimeSignatureList.Count - 1
      tmpTimeEvent = Project.TimeSignatureList(I)
      If tmpTimeEvent2 IsNot Nothing AndAlso tmpTimeEvent2.BeatN <= BeatN And tmpTimeEvent.BeatN > BeatN Then Exit For
      If tmpTimeEvent2 IsNot Nothing Then
        DistanceBars = (tmpTimeEvent.BeatN - tmpTimeEvent2.BeatN)
        TotalBars += Int(DistanceBars / (tmpTimeEvent2.Data(0) * (4 / (2 ^ tmpTimeEvent2.Data(1)))))
      Else
        DistanceBars = tmpTimeEvent.BeatN
        TotalBars += Int(DistanceBars / 4)
      End If
      tmpTimeEvent2 = tmpTimeEvent
      tmpTimeEvent = Nothing
    Next
    ' With no time signatures the caption is "-".
    If tmpTimeEvent2 Is Nothing Then Return "-"
    DistanceBars = (BeatN - tmpTimeEvent2.BeatN)
    ' The remainder is measured with the last signature at or before BeatN. Example with one 4/4
    ' event (4,2) at beat 0 and BeatN 9: bar length 4, BarBeatNObj 2.25, fraction 0.25, beat
    ' 0.25*4+1 = 2, bar 0+2+1 = 3.
    Dim BarBeatNObj = DistanceBars / (tmpTimeEvent2.Data(0) * (4 / (2 ^ tmpTimeEvent2.Data(1))))
    Dim DecVal = BarBeatNObj - Int(BarBeatNObj)
    Dim FinalBeatVal = (DecVal * tmpTimeEvent2.Data(0)) + 1
    UseBold = False
    ' UseBold is set only when the position falls exactly on the first beat of a bar.
    If FinalBeatVal = 1 Then UseBold = True
    TotalBars += Int(BarBeatNObj) + 1
    Dim tmpStr As String = Format(TotalBars, "#00") & "|" & Format(FinalBeatVal, "00.00")
    ' Mid$ overwrites the third character from the end, the beat's decimal separator, with "|";
    ' the example above goes from 03|02.00 to 03|02|00.
    Mid$(tmpStr, tmpStr.Length - 2, 1) = "|"
    Return tmpStr
  End Function

  Public Function TextToBeats(Text As String) As Double
    Throw New Exception("Error (Implement function)")
  End Function
#End Region

#Region "CleanUp"
  ''' <summary>
  ''' Deletes .jpg files in the video snapshot folder whose names do not start with the current
  ''' video's five-character prefix; with no video loaded the prefix is empty and every snapshot is
  ''' deleted. Returns True if at least one file was removed.
  ''' </summary>
  Public Function CleanUp_VideoSnaps(UpdateDialog As Boolean, Optional wForm As frmCleanUp = Nothing) As Boolean
    Dim CurrentVideoPrefix As String = ""
    If Project.Video IsNot Nothing AndAlso Project.Video.HasVideoFile Then CurrentVideoPrefix = Project.Video.FilePrefix


    Dim WorkPath As String = Project.Paths.VideoSnapshotsPath
    If Right$(WorkPath, 1) <> "\" Then WorkPath &= "\"
    If Not Directory.Exists(WorkPath) Then Return False

    Dim Files As ObjectModel.ReadOnlyCollection(Of String)
    Try
      ' Only the top level is searched, and a failing search counts as nothing deleted.
      Files = My.Computer.FileSystem.GetFiles(WorkPath, FileIO.SearchOption.SearchTopLevelOnly, {"*.jpg"})
    Catch ex As Exception
      Return False
    End Try

    Dim Cont As Integer = 0
    If Files.Count > 0 Then
      For Each Tmp In Files
        If Left(IO.Path.GetFileName(Tmp), 5) = CurrentVideoPrefix Then Continue For
        Try
          File.Delete(Tmp)
          Cont += 1
        Catch ex As Exception
        End Try
        ' Cont counts successful deletes only; the two count labels become visible on the first
        ' one.
        If UpdateDialog AndAlso wForm IsNot Nothing Then
          wForm.Label4.Text = CStr(Cont)
          If Cont = 1 Then wForm.Label3.Visible = True : wForm.Label4.Visible = True
          Application.DoEvents()
        End If
      Next
    End If
    Return (Cont > 0)
  End Function
#End Region

#Region "Add video file"
  ''' <summary>
  ''' Imports a video through the external VideoTools program and returns True only when the tool
  ''' reports exit code 0 and the track has been added; every other path, including the early exits,
  ''' returns the default False.
  ''' </summary>
  Public Function AddVideoFile(VideoPath As String, ExtractAudioOnly As Boolean, OwnerForm As Form) As Boolean
    If Not File.Exists(VideoPath) Then MsgBox("File does not exist: " & vbCrLf & VideoPath, vbCritical, "Error") : Return False
    If Not Directory.Exists(Project.Paths.VideoSnapshotsPath) Then
      Try : Directory.CreateDirectory(Project.Paths.VideoSnapshotsPath)
      Catch ex As Exception
        MsgBox("Error creating folder: " & vbCrLf & Project.Paths.VideoSnapshotsPath, vbCritical, "Error")
        Exit Function
      End Try
    End If

    'Create new audio file path
    Dim AudioPath As String = Project.Paths.AudioPath & "\" & IO.Path.GetFileNameWithoutExtension(VideoPath) & ".wav"
    ' Util.GetFreeFilePath receives the wanted WAV path, in the project audio folder and named
    ' after the video.
    AudioPath = Util.GetFreeFilePath(AudioPath)

    'Run VideoTools app
    Dim TempPath = Path.GetTempFileName
    Dim vtParameters As New vtParameters

    vtParameters.Mode = Main.vtParameters.ModeEnum.Extract
    Dim SnapPrefix As String
    With vtParameters.ExtractOptions
      .FrameIntervalSecs = 2
      .OutputAudioFile = AudioPath
      .ReadOnlyTextBoxes = True
      .SnapshotsFolder = Path.GetFullPath(Project.Paths.VideoSnapshotsPath)
      ' A snapshot prefix not yet used in the folder keeps this video's frames apart from others,
      ' and is the prefix CleanUp_VideoSnaps later spares.
      .SnapFilesPrefix = AddVideoFile_GetFilePrefix(.SnapshotsFolder)
      .SourceVideo = VideoPath
      .StartWhenLoaded = True
      .CloseWhenFinished = True
      .ExtractAudioOnly = ExtractAudioOnly
      SnapPrefix = .SnapFilesPrefix
    End With

    If Not Util.SerializeOBJ_ToFile(TempPath, vtParameters) Then MsgBox("Error passing parameters", vbCritical, "Add video file")

    Dim Proces As New Process
    Dim VTApp As Boolean = True
    Try
      Proces.StartInfo.UseShellExecute = False
      Proces.StartInfo.FileName = Path.GetFullPath(Util.GetAbsolutePath(My.Settings.VideoTools, False))
      Proces.StartInfo.CreateNoWindow = True
      Proces.StartInfo.Arguments = """" & TempPath & """"
      Proces.Start()
      If OwnerForm IsNot Nothing Then OwnerForm.Enabled = False
      ' The owner form is disabled and the message loop is pumped every 100 ms until the tool
      ' exits, so the window keeps repainting but cannot be used meanwhile.
      Do Until Proces.HasExited
        Application.DoEvents()
        Thread.Sleep(100)
      Loop
      If OwnerForm IsNot Nothing Then
        Try : OwnerForm.Enabled = True : OwnerForm.Focus()
        Catch ex As Exception
        End Try
      End If
    Catch ex As Exception
      MsgBox(ex.Message, vbCritical, "VideoTools app")
      VTApp = False
    End Try
    Proces.Dispose()
    If VTApp Then
      If Util.DeSerializeOBJ_FromFile(TempPath, vtParameters) Then
        With vtParameters.Result
          'Get results
          If .ExitCode = 0 Then
            ' Undo states for the video and the channel order are captured before anything
            ' changes.
            Dim VideoChangeUndo As New UndoState.VideoChange
            VideoChangeUndo.SaveState(Project, 0)
            Dim ChannelChangeUndo As New UndoState.ChannelOrder
            ChannelChangeUndo.UndoType = UndoState.UndoStateTypeENUM.MultipleChannels
            ChannelChangeUndo.SaveState(Project, 0)

            'Set the video file and snaps
            If Not ExtractAudioOnly Then
              Project.Video.ClearCurrentVideo()
              Project.Video.FilePrefix = SnapPrefix
              Project.Video.SetVideoFile(VideoPath, .TotalSnaps, vtParameters.ExtractOptions.FrameIntervalSecs)
            End If

            'Add audio track/s
            Dim AudioChanID = Project.Edit.Track.AddNewMusicTrack()
            Project.AudioChannel(AudioChanID).ChannelName = "Video"
            Project.AudioChannel(AudioChanID).IsVideoAudio = Not ExtractAudioOnly
            ' Removing and reinserting the ID moves the new track to the top of the channel order.
            Project.ChannelsOrder.Remove(AudioChanID)
            Project.ChannelsOrder.Insert(0, AudioChanID)

            'Create the file item
            Dim AudioInfo As New AudioEngine.AudioFileInfo(AudioPath)
            ' The event list is locked only around adding the audio event at position 0.
            Project.AudioChannel(AudioChanID).AudioEngineEvents.LockEventList()
            Project.Edit.Events.AddAudioEvent(AudioChanID, 0, AudioInfo, False)
            Project.AudioChannel(AudioChanID).AudioEngineEvents.UnLockEventList()

            Project.RaiseEvent_UpdateTracksView(Me)
            Project.RaiseEvent_UpdateEventsView(Me, -1L)

            ' One undo entry bundles the track addition, the video change and the channel order
            ' states.
            Dim UndoData As New UndoClass("add video to project", AudioChanID, UndoState.UndoStateTypeENUM.Video, 0)
            Dim UndoDataTrackAdd As New UndoState.ChannelAdded
            UndoDataTrackAdd.ChannelID = AudioChanID
            UndoDataTrackAdd.UndoType = UndoState.UndoStateTypeENUM.Track
            UndoDataTrackAdd.SaveState(Project, AudioChanID)
            UndoData.States.Add(UndoDataTrackAdd)

            UndoData.States.Add(VideoChangeUndo)
            UndoData.States.Add(ChannelChangeUndo)
            Project.Undo.AddUndo(UndoData)

            Project.RaiseEvent_ProjectLengthChanged(Me)
            AddVideoFile = True
          End If
        End With
      Else
        MsgBox("Error parsing result", vbCritical, "Add video file")
      End If
    End If

    'Delete temp file
    Try : File.Delete(TempPath) : Catch ex As Exception : End Try

    'Bring main form to focus
    Try : GlobalModule.frmMainObj.Focus() : Catch ex As Exception : End Try
  End Function

  ''' <summary>
  ''' Tries prefixes AAAA- through ZZZZ- in order and returns the first that no .jpg in the folder
  ''' starts with; a failing search also counts as unused. E.g. if only AAAA- files exist, AAAB- is
  ''' returned.
  ''' </summary>
  Private Function AddVideoFile_GetFilePrefix(WorkPath As String) As String
    If Right$(WorkPath, 1) <> "\" Then WorkPath &= "\"
    For A = 65 To 90 '65=A 90=Z
      For B = 65 To 90
        For C = 65 To 90
          For D = 65 To 90
            Dim FilePrefix As String = Chr(A) & Chr(B) & Chr(C) & Chr(D) & "-"
            Dim Files As ObjectModel.ReadOnlyCollection(Of String)
            Try
              Files = My.Computer.FileSystem.GetFiles(WorkPath, FileIO.SearchOption.SearchTopLevelOnly, {FilePrefix & "*.jpg"})
            Catch ex As Exception
              Files = Nothing
            End Try
            If Files Is Nothing Then Return FilePrefix Else If Files.Count = 0 Then Return FilePrefix
          Next
        Next
      Next
    Next
  End Function
#End Region

End Class
