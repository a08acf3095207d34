' Adds, removes, renames and reorders the project's audio and MIDI channels, keeping three places
' in step: the project's channel collections, its ChannelsOrder list and the audio engine's own
' channel lists. All new audio channels go through pvAddAudioTrack, which builds the engine node,
' joins the channel's events to the project's ChannelEventsHandler and appends the ID to
' ChannelsOrder. Default names are numbered by counting existing channels of the same kind.
' Removal stalls the engine before changing anything and resumes it afterwards, and insert effects
' are removed only while the engine channel is locked.
Partial Public Class EditTrackClass : Inherits EditParentClass

    Sub New(ByVal wProject As ProjectClass)
        MyBase.New()
        Project = wProject
    End Sub

    Public Sub SetTrackName(ByVal ChannelID As Long, ByVal NewName As String)
        Dim Channel = Project.Channel(ChannelID)
        ' Channels of any other type, including Nothing for an unknown ID, fail both tests, so the
        ' call then does nothing.
        If TypeOf Channel Is AudioChannel Then
            CType(Channel, AudioChannel).ChannelName = NewName
        ElseIf TypeOf Channel Is MidiChannel Then
            CType(Channel, MidiChannel).ChannelName = NewName
        End If
    End Sub

    ''' <summary>
    ''' Stable partition of ChannelsOrder: non-Main channels keep their relative order and every
    ''' Main follows, also in its original order, so [5 (Main), 2, 7] becomes [2, 7, 5]. The same
    ''' list object is cleared and refilled rather than replaced, and the tracks view is told only
    ''' after the new order is complete.
    ''' </summary>
    Public Sub PutMainsAtLast()
        Dim MainChannelIDs As New List(Of Long)
        Dim OtherChannelIDs As New List(Of Long)
        Dim Channel As Object
        Dim ChannelID As Int32
        For Each ChannelID In Project.ChannelsOrder
            Channel = Project.Channel(ChannelID)
            If TypeOf Channel Is AudioChannel Then
                If CType(Channel, AudioChannel).Type = AudioChannel.AudioChannelType.Main Then
                    MainChannelIDs.Add(ChannelID)
                Else
                    OtherChannelIDs.Add(ChannelID)
                End If
            Else
                OtherChannelIDs.Add(ChannelID)
            End If
        Next
        Project.ChannelsOrder.Clear()
        Project.ChannelsOrder.AddRange(OtherChannelIDs)
        Project.ChannelsOrder.AddRange(MainChannelIDs)
        Project.RaiseEvent_UpdateTracksView(Me)
    End Sub

    ''' <summary>
    ''' Creates an ordinary recording channel, then renames it and flags it as music. The number is
    ''' one more than the count of input channels flagged as music, counted before this channel's
    ''' own flag is set.
    ''' </summary>
    Public Function AddNewMusicTrack() As Long
        Dim ChannelID As Long = AddNewAudioTrack()
        Project.AudioChannel(ChannelID).ChannelName = "Music " & GetAudioChannelNumber(AudioChannel.AudioChannelType.Input, True)
        Project.AudioChannel(ChannelID).IsMusicChannel = True
        Return ChannelID
    End Function

    Public Function RemoveTrackFX(ByVal ChannelID As Long) As Boolean

        Dim wChannel As AudioChannel = Project.AudioChannel(ChannelID)
        If wChannel Is Nothing Then Return False

        Dim engChannel As AudioEngine.AudioChannel = wChannel.AudioEngineChannel
        ' The engine channel stays locked for the whole removal and is unlocked before the inserts
        ' view is refreshed.
        engChannel.LockChannel()

        ' Always takes index 0, so each pass shortens the list and the loop ends when it is empty.
        ' The function returns False only for an unknown channel ID.
        While engChannel.FXList.Count > 0
            Dim wFX As AudioEngine.VSTFx = engChannel.FXList(0)
            engChannel.FXList.Remove(wFX)
            wFX.Free(False)
        End While

        engChannel.UnlockChannel()

        wChannel.RaiseEvent_UpdateAllInserts()
        Return True

    End Function

    Public Function RemoveTrackFX(ByVal ChannelID As Long, ByVal FxID As Long) As Boolean

        Dim wChannel As AudioChannel = Project.AudioChannel(ChannelID)
        If wChannel Is Nothing Then Return False

        Dim engChannel As AudioEngine.AudioChannel = wChannel.AudioEngineChannel
        engChannel.LockChannel()

        Dim Removed As Boolean = False
        ' Leaving the loop right after Remove means the enumeration never continues over the
        ' changed list. False when no effect has a matching ObjectID, but the inserts view is
        ' still refreshed once the channel exists.
        For Each Fx As AudioEngine.VSTFx In engChannel.FXList
            If Fx.ObjectID = FxID Then
                engChannel.FXList.Remove(Fx)
                Fx.Free(False)
                Removed = True
                Exit For
            End If
        Next
        engChannel.UnlockChannel()

        wChannel.RaiseEvent_UpdateAllInserts()
        Return Removed

    End Function

    ''' <summary>
    ''' Gives the number for a new default name: one plus the count of audio channels matching both
    ''' Type and the music flag. With two auxiliaries present the next is "Aux 3". Names already in
    ''' use are not consulted, only the count.
    ''' </summary>
    Public Function GetAudioChannelNumber(ByVal Type As AudioChannel.AudioChannelType, ByVal IsMusicChannel As Boolean) As Integer
        Dim Count As Integer = 1
        For Each wAudioChannel As AudioChannel In Project.AudioChannels
            If wAudioChannel.Type = Type AndAlso wAudioChannel.IsMusicChannel = IsMusicChannel Then
                Count += 1
            End If
        Next
        Return Count
    End Function

    Public Function GetMidiChannelNumber() As Integer
        ' Counts every MIDI channel, so with three present the next is "Midi 4".
        Return Project.MidiChannels.Count + 1
    End Function

    ''' <summary>
    ''' A recording channel, named "Channel N", on the first output.
    ''' </summary>
    Public Function AddNewAudioTrack() As Long
        Dim Name As String = "Channel " & GetAudioChannelNumber(AudioChannel.AudioChannelType.Input, False)
        Dim ChannelID As Long = pvAddAudioTrack(AudioChannel.AudioChannelType.Input, -1, Name, pvFirstOutputID())
        ' Only recording channels draw the next colour from the project's sequence; auxiliaries,
        ' subgroups and Mains keep the colour AudioChannel gives them.
        Project.AudioChannel(ChannelID).EventsColorRGB = Project.Util.GetNextAudioChannelColor()
        Return ChannelID
    End Function

    Public Function AddNewAuxiliar() As Long
        Dim Name As String = "Aux " & GetAudioChannelNumber(AudioChannel.AudioChannelType.Aux, False)
        Return pvAddAudioTrack(AudioChannel.AudioChannelType.Aux, -1, Name, pvFirstOutputID())
    End Function

    ''' <summary>
    ''' Same as AddNewAuxiliar apart from Type and name prefix, and also routed to the first output
    ''' pair.
    ''' </summary>
    Public Function AddNewSubGroup() As Long
        Dim Name As String = "SubGroup " & GetAudioChannelNumber(AudioChannel.AudioChannelType.SubGroup, False)
        Return pvAddAudioTrack(AudioChannel.AudioChannelType.SubGroup, -1, Name, pvFirstOutputID())
    End Function

    ''' <summary>
    ''' A Main fader on the first stereo output that has none; callers check CanAddNewMainChannel.
    ''' </summary>
    Public Function AddNewMain() As Long
        ' Stays -1 when no pair qualifies, and pvAddAudioTrack then leaves the new channel's
        ' output as constructed.
        Dim OutputID As Long = -1
        ' Stepping by 2 tries only pairs that start at indexes 0, 2, 4 and so on. Each candidate
        ' is the left output's ID plus StereoFlag, and the first one ValidMainFaderOutput accepts
        ' is used.
        For x As Integer = 0 To AudioEngine.AE.ASIOOutputs.Count - 1 Step 2
            Dim Dev As AudioEngine.DeviceID = AudioEngine.AE.ASIOOutputs(x)
            If Project.Audio.ValidMainFaderOutput(Dev.ID + Project_Audio.StereoFlag) Then
                OutputID = Dev.ID + Project_Audio.StereoFlag
                Exit For
            End If
        Next
        Dim Name As String = "Main " & GetAudioChannelNumber(AudioChannel.AudioChannelType.Main, False)
        Return pvAddAudioTrack(AudioChannel.AudioChannelType.Main, -1, Name, OutputID)
    End Function

    ''' <summary>
    ''' Recreates a removed audio track under its old ID (undo). Its name and colours are set by the
    ''' caller.
    ''' </summary>
    Public Function AddCustomAudioTrack(ByVal Type As AudioChannel.AudioChannelType, ByVal ChannelID As Long, ByVal OutputID As Long) As Boolean
        ' Project.Channel finds audio and MIDI channels alike, so an ID held by either kind is
        ' refused and no two channels share an ID.
        If Project.Channel(ChannelID) IsNot Nothing Then Return False
        pvAddAudioTrack(Type, ChannelID, "Channel", OutputID)
        Return True
    End Function

    ''' <summary>
    ''' Built here rather than in pvAddAudioTrack. The engine node is a plain
    ''' AudioEngine.MidiChannel fed by the channel's own event source, and it is added to the
    ''' engine's MidiChannels list by hand. It is joined to the same three handlers as audio
    ''' channels.
    ''' </summary>
    Public Function AddNewMidiTrack() As Long
        Dim Chn As New MidiChannel(Project)
        Chn.ChannelName = "Midi " & GetMidiChannelNumber()
        Chn.AudioEngineChannel = New AudioEngine.MidiChannel
        Chn.AudioEngineChannel.Inputs.Add(Chn.AudioEngineEvents)
        Project.AudioEngine.MidiChannels.Add(Chn.AudioEngineChannel)
        AddHandler Chn.MsgToProject, AddressOf Project.ChannelEventsHandler.MsgToProject
        AddHandler Chn.TitleBar_RightClick, AddressOf Project.ChannelEventsHandler.ChannelTitleBar_RightClick
        AddHandler Chn.ChannelSelected, AddressOf Project.ChannelEventsHandler.handlerChannelSelected

        Project.MidiChannels.Add(Chn)
        Project.ChannelsOrder.Add(Chn.ID)
        Return Chn.ID
    End Function

    ''' <summary>
    ''' Takes the channel out of the engine and the project. Channels routed to a removed Main or
    ''' SubGroup go back to its output, and sends to a removed auxiliar are dropped. False when
    ''' the channel does not exist or the engine can't be stalled (while recording).
    ''' </summary>
    Public Function RemoveChannel(ByVal ChannelID As Long) As Boolean
        Dim Channel As Object = Project.Channel(ChannelID)
        If Channel Is Nothing Then Return False
        Dim StallResult As ProjectClass.StallEngineResult
        ' Both checks come before any change, so a missing channel never stalls the engine. Once
        ' StallEngine succeeds, every path below reaches ResumeEngine with the same StallResult.
        If Not Project.StallEngine(StallResult) Then Return False

        If TypeOf Channel Is AudioChannel Then
            Dim Chn As AudioChannel = CType(Channel, AudioChannel)
            Project.Audio.ClearChannelInput(ChannelID)
            Project.Audio.RemoveChannelFromOutput(Chn)
            Project.AudioChannels.Remove(Chn)
            With Project.AudioEngine
                ' The node is removed from all four engine lists instead of looking up which one
                ' its type uses.
                .InputChannels.Remove(Chn.AudioEngineChannel)
                .SubGroupsChannels.Remove(Chn.AudioEngineChannel)
                .AuxiliarChannels.Remove(Chn.AudioEngineChannel)
                .MainChannels.Remove(Chn.AudioEngineChannel)
            End With

            For Each Other As AudioChannel In Project.AudioChannels
                ' Drops sends aimed at the removed channel from every remaining channel; only
                ' channels that lost a send refresh their aux view.
                If Other.Sends.RemoveAll(Function(s As SendClass) s.AuxID = ChannelID) > 0 Then Other.RaiseEvent_UpdateAllAux()
                ' For a removed SubGroup, a channel whose OutputDeviceID carries SubgroupFlag and
                ' whose masked ID equals ChannelID takes over the SubGroup's own output, so it now
                ' feeds the device the SubGroup fed.
                If Chn.Type = AudioChannel.AudioChannelType.SubGroup AndAlso (Other.OutputDeviceID And Project_Audio.SubgroupFlag) <> 0 AndAlso (Other.OutputDeviceID And Project_Audio.IDMask) = ChannelID Then
                    Other.OutputDeviceID = Chn.OutputDeviceID
                End If
            Next
            ' A removed Main passes its output device to ReRouteChannels. Device routing is then
            ' rebuilt after every audio channel removal.
            If Chn.Type = AudioChannel.AudioChannelType.Main Then Project.Audio.ReRouteChannels(Chn.OutputDeviceID)
            Project.Audio.RouteOutputsToDevice()
        Else
            Dim Chn As MidiChannel = CType(Channel, MidiChannel)
            ' An instrument ID of 0 means there is no instrument to detach the channel from.
            If Chn.OutputInstrumentID <> 0 Then Project.VSTi.Util_RemoveMidiChannelFromVSTi(Chn.OutputInstrumentID, Chn.AudioEngineChannel.ObjectID)
            Project.AudioEngine.MidiChannels.Remove(Chn.AudioEngineChannel)
            Project.MidiChannels.Remove(Chn)
        End If

        ' ChannelsOrder is updated for both kinds while the engine is still stalled.
        Project.ChannelsOrder.Remove(ChannelID)
        Project.ResumeEngine(StallResult)
        Return True
    End Function

    ''' <summary>
    ''' Makes the channel (under ChannelID, or under a new ID for -1), its engine node and its place
    ''' at the end of ChannelsOrder, joins its messages to the project's ChannelEventsHandler, then
    ''' routes it.
    ''' </summary>
    Private Function pvAddAudioTrack(ByVal Type As AudioChannel.AudioChannelType, ByVal ChannelID As Long, ByVal Name As String, ByVal OutputID As Long) As Long
        Dim Chn As New AudioChannel(Project)
        ' -1 keeps the ID given by the AudioChannel constructor; any other value is used as is,
        ' which lets AddCustomAudioTrack restore an old ID.
        If ChannelID <> -1 Then Chn.ID = ChannelID
        Chn.Type = Type
        Chn.ChannelName = Name
        Chn.ShowInput = (Type = AudioChannel.AudioChannelType.Input)
        Chn.ShowRecordButton = (Type = AudioChannel.AudioChannelType.Input)
        Chn.AudioEngineChannel = Project.Audio.Create_AE_AudioChannel(Chn)
        AddHandler Chn.MsgToProject, AddressOf Project.ChannelEventsHandler.MsgToProject
        AddHandler Chn.TitleBar_RightClick, AddressOf Project.ChannelEventsHandler.ChannelTitleBar_RightClick
        AddHandler Chn.ChannelSelected, AddressOf Project.ChannelEventsHandler.handlerChannelSelected

        Project.AudioChannels.Add(Chn)
        Project.ChannelsOrder.Add(Chn.ID)
        ' The output is set only after the channel is in AudioChannels and ChannelsOrder; -1
        ' leaves the output it was constructed with.
        If OutputID <> -1 Then Chn.OutputDeviceID = OutputID
        Return Chn.ID
    End Function

    ''' <summary>
    ''' The first stereo pair of outputs, or -1 when there is no output.
    ''' </summary>
    Private Function pvFirstOutputID() As Long
        If AudioEngine.AE.ASIOOutputs.Count = 0 Then Return -1
        ' A single output can't form a pair, so its bare ID is returned without StereoFlag. With
        ' two or more outputs, the first ID plus StereoFlag stands for outputs 0 and 1 together.
        If AudioEngine.AE.ASIOOutputs.Count = 1 Then Return AudioEngine.AE.ASIOOutputs(0).ID
        Return AudioEngine.AE.ASIOOutputs(0).ID + Project_Audio.StereoFlag
    End Function

End Class
