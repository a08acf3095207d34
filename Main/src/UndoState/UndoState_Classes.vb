Imports AudioEngine

Namespace UndoState
''' <summary>
''' Base of all undo snapshots. `SaveState` records the channel and calls the subclass capture;
''' `RestoreState` does nothing until a capture has completed. Subclasses set `UndoType` and decide
''' whether the audio engine is stopped around the restore.
''' </summary>
Public MustInherit Class UndoState_ParentClass
    Public UndoType As UndoStateTypeENUM
    Public StallsAudioEngine As Boolean
    Public ChannelID As Long
    Private StateSaved As Boolean
    ''' <summary>
    ''' Shared by every undo state of every subclass, so each `GetUndoFilePath` call in the process
    ''' gets a new name (`undo.1`, `undo.2`, and so on). Nothing here resets it.
    ''' </summary>
    Protected Shared UndoStateFileCounter As Long

    ''' <summary>
    ''' Must be set by whoever creates the state before any capture that asks for an undo file path.
    ''' </summary>
    Public UndoFolder As String
    Protected UndoPath As String

    Protected MustOverride Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
    Protected MustOverride Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)

    Protected Function GetUndoFilePath() As String
        ' VB string comparison treats Nothing as equal to "", so an unset folder also throws here.
        If UndoFolder = "" Then Throw New Exception("GetUndoFilePath - Folder path is empty")
        UndoStateFileCounter += 1
        Return UndoFolder & "\undo." & UndoStateFileCounter

    End Function

    ''' <summary>
    ''' `StateSaved` is set only after the capture returns, so a capture that throws (for example
    ''' `FxList` on a non-audio channel) leaves the state unrestorable.
    ''' </summary>
    Public Sub SaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Me.ChannelID = ChannelID
        pvSaveState(Project, ChannelID)
        StateSaved = True
    End Sub


    ''' <summary>
    ''' -1 means restore to the channel recorded at save time; any other value applies the snapshot
    ''' to that channel instead.
    ''' </summary>
    Public Sub RestoreState(ByVal Project As ProjectClass, Optional ByVal ChannelID As Long = -1)
        If StateSaved = False Then Return
        If StallsAudioEngine Then Project.StopEngine()
        If ChannelID <> -1 Then
            pvRestoreState(Project, ChannelID)
        Else
            pvRestoreState(Project, Me.ChannelID)
        End If
        If StallsAudioEngine Then Project.StartStopIdleIfNecessary()
    End Sub


End Class

''' <summary>
''' Snapshot of the project's video info. It stores a `Clone` on save and assigns a fresh `Clone` on
''' restore, so the stored object is never handed to the project directly and can be restored again.
''' </summary>
Public Class VideoChange
    Inherits UndoState_ParentClass
    Implements ICloneable


    Private VideoInfo As Project_VideoInfo

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Project.Video = VideoInfo.Clone
        Project.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoChanged, Nothing)
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Me.ChannelID = ChannelID
        VideoInfo = Project.Video.Clone
    End Sub

    ''' <summary>
    ''' `MemberwiseClone` is shallow, so the clone shares the `VideoInfo` reference with the
    ''' original.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

    ''' <summary>
    ''' This is the only subclass shown that sets `StallsAudioEngine`, so only video restores stop
    ''' and restart the engine.
    ''' </summary>
    Sub New()
        MyBase.New()
        StallsAudioEngine = True
        UndoType = UndoStateTypeENUM.Video
    End Sub

End Class

''' <summary>
''' Per-channel event snapshot. The runtime type of the channel decides whether wave or MIDI events
''' are kept; for any other channel type, both save and restore do nothing.
''' </summary>
Public Class EventsCopy
    Inherits UndoState_ParentClass
    Implements ICloneable

    Dim MidiEventsList As List(Of MidiEvent)
    Dim WaveEventsList As List(Of WaveEventClass)


    Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        UndoType = UndoStateTypeENUM.Events
        Dim ch As Object = Project.Channel(ChannelID)
        If TypeOf ch Is AudioChannel Then
            ' Each event is cloned one by one into a new list rather than keeping a reference to
            ' the channel's own list.
            WaveEventsList = New List(Of WaveEventClass)
            Dim chn As AudioChannel = ch
            For Each e As WaveEventClass In chn.AudioEngineEvents.EventsList
                WaveEventsList.Add(e.Clone)
            Next
        ElseIf TypeOf ch Is MidiChannel Then
            MidiEventsList = New List(Of MidiEvent)
            Dim chn As MidiChannel = ch
            For Each e As MidiEvent In chn.AudioEngineEvents.MidiEvents
                MidiEventsList.Add(e.Clone)
            Next
        End If
    End Sub

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        UndoType = UndoStateTypeENUM.Events
        Dim ch As Object = Project.Channel(ChannelID)
        If TypeOf ch Is AudioChannel Then
            Dim chn As AudioChannel = ch
            ' The list swap is done inside `LockEventList`/`UnLockEventList`, and the events view
            ' is refreshed only afterwards.
            chn.AudioEngineEvents.LockEventList()
            chn.AudioEngineEvents.EventsList = WaveEventsList
            chn.AudioEngineEvents.UnLockEventList()
            Project.RaiseEvent_UpdateEventsView(Me, ChannelID)
        ElseIf TypeOf ch Is MidiChannel Then
            Dim chn As MidiChannel = ch
            chn.AudioEngineEvents.LockEventList()
            chn.AudioEngineEvents.MidiEvents = MidiEventsList
            chn.AudioEngineEvents.UnLockEventList()
            Project.RaiseEvent_UpdateEventsView(Me, ChannelID)
        End If
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

End Class

''' <summary>
''' Snapshot of insert settings only, one `InsertData` entry per insert index, for audio channels;
''' other channel types throw in both save and restore.
''' </summary>
Public Class FxList
    Inherits UndoState_ParentClass
    Implements ICloneable
    Dim wList As List(Of GUIControls.iAudioChannelDefinitions.InsertDataClass)

    Sub New()
        MyBase.New()

    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        UndoType = UndoStateTypeENUM.FxList
        wList = New List(Of GUIControls.iAudioChannelDefinitions.InsertDataClass)
        Dim ch As Object = Project.Channel(ChannelID)
        If TypeOf ch Is AudioChannel Then
            Dim chn As AudioChannel = ch
            For c As Integer = 0 To chn.TotalInserts - 1
                ' Entries follow index order 0 to `TotalInserts - 1`, and the whole list is passed
                ' back unchanged to `ChangeInsertSettings`.
                wList.Add(chn.InsertData(c))
            Next
        Else
            Throw New Exception("Can't save FX list of non audio channel")
        End If
    End Sub

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim ch As Object = Project.Channel(ChannelID)
        If TypeOf ch Is AudioChannel Then
            Dim chn As AudioChannel = ch
            chn.ChangeInsertSettings(wList)
            chn.RaiseEvent_UpdateAllInserts()
        Else
            Throw New Exception("pvRestoreState: Invalid channel type")
        End If
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

End Class

''' <summary>
''' Like `FxList`, but also keeps the channel's plugin objects and, for each one, its program saved
''' to its own undo file, so plugins removed after the snapshot can be recreated.
''' </summary>
Public Class FxListPlusVSTData
    Inherits UndoState_ParentClass
    Implements ICloneable
    Private InsertDataList As New List(Of GUIControls.iAudioChannelDefinitions.InsertDataClass)
    ''' <summary>
    ''' Order matches the channel's `FXList` at save time; the restore rebuilds `FXList` in this
    ''' same order.
    ''' </summary>
    Private vstList As New List(Of VSTDataClass)

    ''' <summary>
    ''' Pairs a plugin object with the undo file holding its saved program; an empty file path means
    ''' saving the program failed.
    ''' </summary>
    Private Class VSTDataClass
        Public Vst As VSTFx
        Public VstStatusFile As String
    End Class

    Sub New()
        MyBase.New()

    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        UndoType = UndoStateTypeENUM.FxList
        InsertDataList = New List(Of GUIControls.iAudioChannelDefinitions.InsertDataClass)
        vstList = New List(Of VSTDataClass)
        Dim ch As Object = Project.Channel(ChannelID)
        If TypeOf ch Is AudioChannel Then
            Dim chn As AudioChannel = ch
            For c As Integer = 0 To chn.TotalInserts - 1
                InsertDataList.Add(chn.InsertData(c))
            Next

            For Each vst As VSTFx In chn.AudioEngineChannel.FXList
                Dim n As New VSTDataClass
                n.Vst = vst
                ' Each plugin uses one number from the shared counter, so every program file name
                ' is unique.
                n.VstStatusFile = GetUndoFilePath()
                If vst.Program_SaveToFile(n.VstStatusFile) = False Then n.VstStatusFile = ""
                vstList.Add(n)
            Next
        Else
            Throw New Exception("Can't save FX list of non audio channel")
        End If
    End Sub

    ''' <summary>
    ''' Matches by `ObjectID`. Saved plugins still in the channel are reused as they are; saved
    ''' plugins now missing are reloaded from their DLL path, given their old `ObjectID` and
    ''' program; current plugins missing from the snapshot are freed. Example: saved [A,B], current
    ''' [B,C] gives new list [A',B], and C is freed.
    ''' </summary>
    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim ch As Object = Project.Channel(ChannelID)
        If TypeOf ch Is AudioChannel Then
            Dim chn As AudioChannel = ch

            Dim OriginalInserts As New List(Of VSTFx)
            Dim VSTsToRemove As New List(Of VSTFx)
            For Each n As VSTDataClass In vstList
                If util_FXList_Contains(chn, n.Vst.ObjectID) = False Then OriginalInserts.Add(n.Vst)
            Next
            For Each vst As VSTFx In chn.AudioEngineChannel.FXList
                If util_VSTDataList_Contains(vst.ObjectID) = False Then VSTsToRemove.Add(vst)
            Next

            Dim newFXList As List(Of VSTFx) = New List(Of VSTFx)

            For Each newVST As VSTDataClass In vstList
                Dim LoadPrg As Boolean = False
                Dim n As VSTFx
                If OriginalInserts.Contains(newVST.Vst) Then
                    Dim pth As String
                    pth = newVST.Vst.Info.dllPath
                    ' For a "gf:" path, colons become backslashes and `VSTManager` supplies the
                    ' object; e.g. "gf:x" becomes "gf\x". Either way `LoadVST` receives the
                    ' converted path.
                    If Left(newVST.Vst.Info.dllPath, 3) = "gf:" Then
                        pth = Replace(newVST.Vst.Info.dllPath, ":", "\")
                        n = VSTManager.GetVSTObj(pth, AE.SampleRate, Project.AudioEngine.MidiClock)
                    Else
                        n = New VSTFx(AE.SampleRate, Project.AudioEngine.MidiClock)
                    End If
                    If n.LoadVST(pth) Then
                        chn.AddVstToChannel(n, pth, False)
                        ' Restoring the old `ObjectID` lets later snapshots, which match plugins
                        ' by ID, treat the recreated plugin as the same insert.
                        n.ObjectID = newVST.Vst.ObjectID
                        LoadPrg = True
                    Else
                        MsgBox("Error loading VST" & vbCrLf & newVST.Vst.Info.dllPath)
                        ' A plugin that fails to load is left out of the new list after the
                        ' message box; the rest of the restore continues.
                        n = Nothing
                    End If
                Else
                    n = newVST.Vst
                End If

                If n IsNot Nothing Then
                    n.DisplayName = newVST.Vst.DisplayName

                    ' Programs are loaded only into recreated plugins; reused plugins keep their
                    ' current program.
                    If LoadPrg AndAlso newVST.VstStatusFile <> "" Then
                        n.Program_LoadFromFile(newVST.VstStatusFile)
                    End If
                    newFXList.Add(n)
                End If


            Next

            ' The list is swapped under the channel lock, and plugins absent from the snapshot are
            ' freed only after the lock is released.
            chn.AudioEngineChannel.LockChannel()
            chn.AudioEngineChannel.FXList = newFXList
            chn.AudioEngineChannel.UnlockChannel()
            For Each v As VSTFx In VSTsToRemove
                v.Free(False)
            Next

            ' Insert settings are applied after the plugin list has been replaced.
            chn.ChangeInsertSettings(InsertDataList)
            chn.RaiseEvent_UpdateAllInserts()

        Else
            Throw New Exception("pvRestoreState: Invalid channel type")
        End If

    End Sub


    Private Function util_FXList_Contains(ByVal chn As AudioChannel, ByVal vstID As Long) As Boolean
        For Each vst As VSTFx In chn.AudioEngineChannel.FXList
            If vst.ObjectID = vstID Then Return True
        Next
        Return False
    End Function

    Private Function util_VSTDataList_Contains(ByVal vstID As Long) As Boolean
        For Each vst As VSTDataClass In vstList
            If vst.Vst.ObjectID = vstID Then Return True
        Next
        Return False
    End Function


    ''' <summary>
    ''' `MemberwiseClone` shares both lists with the original. `pvSaveState` assigns new lists
    ''' instead of clearing the old ones, so a save into the clone leaves the original's lists
    ''' untouched.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

End Class

End Namespace
