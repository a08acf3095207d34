Imports Main

''' <summary>
''' The channels of a project, as the Channel menu and the track title bar add and remove them:
''' each kind of track joins the project, its order and the engine list of its kind; removing one
''' takes it out of all three and hands on what was routed to it.
''' </summary>
Public Class ChannelsTests
    Implements IDisposable

    ''' <summary>
    ''' Every project a test makes is kept here, so that Dispose can close each one after the test,
    ''' whichever way the test ended.
    ''' </summary>
    Private Projects As New List(Of ProjectClass)

    Private Function NewProject() As ProjectClass
        ' Global_Initialized guards the engine's process-wide setup, so it runs only once across
        ' all tests; a failed init fails the test and shows the engine's error message.
        If Not AudioEngine.AE.Global_Initialized Then Assert.True(AudioEngine.AE.Global_Init(0), AudioEngine.AE.Global_Init_ERRORMSG)
        Projects.Add(New ProjectClass())
        Return Projects.Last()
    End Function

    ' Closes each project as the program does, which stops its engine thread.
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each P As ProjectClass In Projects
            P.Close()
        Next
    End Sub

    <Fact>
    Public Sub AddTracks_EachKindJoinsProjectOrderAndEngine()
        Dim P As ProjectClass = NewProject()
        With P.Edit.Track
            Dim AudioID As Long = .AddNewAudioTrack()
            Dim MusicID As Long = .AddNewMusicTrack()
            Dim SubID As Long = .AddNewSubGroup()
            Dim AuxID As Long = .AddNewAuxiliar()
            Dim MainID As Long = .AddNewMain()
            Dim MidiID As Long = .AddNewMidiTrack()

            ' ChannelsOrder keeps the order in which the tracks were added, across all kinds and
            ' including midi. AudioChannels holds only the five audio kinds, each named and
            ' numbered from 1 within its own kind, so the midi track is checked through
            ' MidiChannel.
            Assert.Equal(New Long() {AudioID, MusicID, SubID, AuxID, MainID, MidiID}, P.ChannelsOrder.ToArray())
            Assert.Equal(New String() {"Channel 1", "Music 1", "SubGroup 1", "Aux 1", "Main 1"},
                         P.AudioChannels.Select(Function(c) c.ChannelName).ToArray())
            Assert.Equal("Midi 1", P.MidiChannel(MidiID).ChannelName)

            ' Each kind's engine channel lands in the engine list for that kind. The music track's
            ' engine list is not checked here.
            Assert.Contains(P.AudioChannel(AudioID).AudioEngineChannel, P.AudioEngine.InputChannels)
            Assert.Contains(P.AudioChannel(SubID).AudioEngineChannel, P.AudioEngine.SubGroupsChannels)
            Assert.Contains(P.AudioChannel(AuxID).AudioEngineChannel, P.AudioEngine.AuxiliarChannels)
            Assert.Contains(P.AudioChannel(MainID).AudioEngineChannel, P.AudioEngine.MainChannels)
            Assert.Contains(P.MidiChannel(MidiID).AudioEngineChannel, P.AudioEngine.MidiChannels)
            ' Only a recording channel shows its record button.
            Assert.True(P.AudioChannel(AudioID).ShowRecordButton)
            Assert.False(P.AudioChannel(MusicID).ShowRecordButton)
            Assert.False(P.AudioChannel(SubID).ShowRecordButton)

            ' A loaded project adds each track as a recording channel and then sets its type.
            Dim Loaded As AudioChannel = P.AudioChannel(.AddNewAudioTrack())
            ' The engine channel is kept from before the type change, because changing Type
            ' replaces it with a new engine channel in the list of the new kind.
            Dim AsInput As AudioEngine.AudioChannel = Loaded.AudioEngineChannel
            Loaded.Type = AudioChannel.AudioChannelType.SubGroup
            Assert.Contains(Loaded.AudioEngineChannel, P.AudioEngine.SubGroupsChannels)
            Assert.DoesNotContain(AsInput, P.AudioEngine.InputChannels)
        End With
    End Sub

    <Fact>
    Public Sub RemoveChannel_TakesItOutAndReroutesWhatFedIt()
        Dim P As ProjectClass = NewProject()
        Dim AudioID As Long = P.Edit.Track.AddNewAudioTrack()
        Dim SubID As Long = P.Edit.Track.AddNewSubGroup()
        Dim AuxID As Long = P.Edit.Track.AddNewAuxiliar()
        Dim Chn As AudioChannel = P.AudioChannel(AudioID)
        Dim SubGroup As AudioChannel = P.AudioChannel(SubID)
        ' The subgroup's own output is saved now, so the test can check that removing the subgroup
        ' hands it on to the channel that fed it.
        Dim SubOutput As Long = SubGroup.OutputDeviceID

        ' Adding SubgroupFlag to the ID marks the output as a subgroup rather than a device, and
        ' the routing wires the engine channel into the subgroup's inputs.
        Chn.OutputDeviceID = SubID + Project_Audio.SubgroupFlag
        Assert.Contains(Chn.AudioEngineChannel, SubGroup.AudioEngineChannel.Inputs)
        Dim Send As New SendClass(P)
        Send.AuxID = AuxID
        Chn.Sends.Add(Send)

        ' Removal is checked in three places: the project's lookup, its order, and the engine list
        ' for the kind.
        Assert.True(P.Edit.Track.RemoveChannel(SubID))
        Assert.Null(P.Channel(SubID))
        Assert.DoesNotContain(SubID, P.ChannelsOrder)
        Assert.DoesNotContain(SubGroup.AudioEngineChannel, P.AudioEngine.SubGroupsChannels)
        Assert.Equal(SubOutput, Chn.OutputDeviceID)

        ' Removing an aux also drops every send that pointed at it, as the empty Sends list shows.
        Assert.True(P.Edit.Track.RemoveChannel(AuxID))
        Assert.Empty(Chn.Sends)
        ' A second removal of the same ID returns False, so the result tells whether a channel was
        ' actually there.
        Assert.False(P.Edit.Track.RemoveChannel(AuxID))
    End Sub

    <Fact>
    Public Sub ChannelMessages_ReachTheProjectsEventsHandler()
        Dim P As ProjectClass = NewProject()
        Dim ID As Long = P.Edit.Track.AddNewAudioTrack()
        ' -1 stands for "not raised", since a raised event overwrites it with the channel's ID.
        Dim Selected As Long = -1, TitleMenu As Long = -1
        AddHandler P.ChannelEventsHandler.ChannelSelected, Sub(ChannelID As Long) Selected = ChannelID
        AddHandler P.ChannelEventsHandler.Show_ChannelTitleBar_ContextMenu, Sub(ChannelID As Long) TitleMenu = ChannelID

        ' Selecting the channel and right-clicking its title bar each reach the project's shared
        ' ChannelEventsHandler, which is where the handlers above listen.
        P.AudioChannel(ID).Selected = True
        P.AudioChannel(ID).TitleBarRightClick()

        Assert.Equal(ID, Selected)
        Assert.Equal(ID, TitleMenu)
    End Sub

    <Fact>
    Public Sub UndoOfRemovedChannel_BringsItBackUnderItsID()
        Dim P As ProjectClass = NewProject()
        Dim ID As Long = P.Edit.Track.AddNewAuxiliar()
        P.AudioChannel(ID).ChannelName = "FX bus"

        ' As the title bar's Delete does it: the channel is saved, removed, and the step recorded.
        Dim Undo As New UndoClass("remove channel", ID, UndoState.UndoStateTypeENUM.ChannelCopy, 0)
        Dim Removed As New UndoState.ChannelRemoved
        ' The state is saved before RemoveChannel, while the channel can still be read. The step
        ' is added to the undo list afterwards, so DoUndo applies it next.
        Removed.SaveState(P, ID)
        Undo.States.Add(Removed)
        Assert.True(P.Edit.Track.RemoveChannel(ID))
        P.Undo.AddUndo(Undo)

        ' DoUndo rebuilds the channel under its old ID, with its name, its type and its place in
        ' the aux engine list restored.
        P.Undo.DoUndo()
        Dim Back As AudioChannel = P.AudioChannel(ID)
        Assert.Equal("FX bus", Back.ChannelName)
        Assert.Equal(AudioChannel.AudioChannelType.Aux, Back.Type)
        Assert.Contains(Back.AudioEngineChannel, P.AudioEngine.AuxiliarChannels)
    End Sub

    <Fact>
    Public Sub UndoOfRemovedChannel_GivesItBackItsInput()
        Dim P As ProjectClass = NewProject()
        Dim ID As Long = P.Edit.Track.AddNewAudioTrack()
        ' This needs the engine to list at least one input device.
        Dim Input As Long = AudioEngine.AE.ASIOInputs(0).ID
        P.AudioChannel(ID).InputDeviceID = Input

        Dim Undo As New UndoClass("remove channel", ID, UndoState.UndoStateTypeENUM.ChannelCopy, 0)
        Dim Removed As New UndoState.ChannelRemoved
        Removed.SaveState(P, ID)
        Undo.States.Add(Removed)
        Assert.True(P.Edit.Track.RemoveChannel(ID))
        P.Undo.AddUndo(Undo)

        P.Undo.DoUndo()
        Assert.Equal(Input, P.AudioChannel(ID).InputDeviceID)
        ' Exactly one DeviceInput is on the restored engine channel, so the input is given back
        ' once and not added twice.
        Assert.Single(P.AudioChannel(ID).AudioEngineChannel.Inputs.OfType(Of AudioEngine.DeviceInput)())

        ' An input whose device is no longer present is named as an error, not read past the list.
        P.AudioChannel(ID).InputDeviceID = AudioEngine.AE.ASIOInputs.Max(Function(D) D.ID) + 1
        Assert.Equal("Error", P.AudioChannel(ID).FullInputName)
    End Sub

End Class
