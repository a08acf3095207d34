''' <summary>
''' Keeps two stacks of undo entries for a project and moves entries between them. AddUndo pushes a
''' new entry and empties the redo stack. DoUndo and DoRedo pop an entry, build its opposite by
''' cloning and re-saving each state against the current project, push that opposite onto the other
''' stack, and only then restore the popped states. The UndoState classes that follow are the states
''' an entry holds: each captures one slice of project data when saved and writes it back when
''' restored, and ChannelRemoved combines several of them to rebuild a whole channel. UI refresh and
''' periodic backups are signalled through events, and the undo stack is trimmed to its newest
''' hundred entries after each AddUndo.
''' </summary>
Public Class UndoManager
    Private Project As ProjectClass

    ''' <summary>
    ''' The top of each stack is the most recent entry, so Peek gives the entry that the next undo
    ''' or redo acts on.
    ''' </summary>
    Private UndoList As New Stack(Of UndoClass)
    Private RedoList As New Stack(Of UndoClass)

    Public Event evUpdateUndoRedoList()
    Public Event evDoBackup()

    ''' <summary>
    ''' Set to True by every AddUndo and never cleared inside this class, so resetting it is left to
    ''' whoever reads it.
    ''' </summary>
    Public UndoAdded As Boolean

    ''' <summary>
    ''' Counts AddUndo calls toward the next backup event; being public, any outside write shifts
    ''' when that event fires.
    ''' </summary>
    Public UndoCount As Integer
    Private Const MaxUndoCount As Integer = 100

    Public Sub ClearAllUndo()
        UndoList.Clear()
        RedoList.Clear()
        RaiseEvent evUpdateUndoRedoList()
    End Sub

    ''' <summary>
    ''' Any new action makes the redo branch meaningless, so the redo stack is emptied. The UI is
    ''' then told to refresh, the backup counter advances, and the undo stack is trimmed if it
    ''' reached the cap.
    ''' </summary>
    Public Sub AddUndo(ByVal Undo As UndoClass)
        UndoList.Push(Undo)
        UndoAdded = True
        RedoList.Clear()

        RaiseEvent evUpdateUndoRedoList()
        pvRaiseBackupEvent()
        CheckUndoCount()
    End Sub

    Public ReadOnly Property UndoCaption() As String
        Get
            If UndoList.Count > 0 Then Return UndoList.Peek.Title Else Return ""
        End Get
    End Property

    Public ReadOnly Property RedoCaption() As String
        Get
            If RedoList.Count > 0 Then Return RedoList.Peek.Title Else Return ""
        End Get
    End Property

    Public Sub New(ByVal Project As ProjectClass)
        Me.Project = Project
    End Sub

    ''' <summary>
    ''' Returns False only when the top undo entry matches the given channel, undo type and type ID
    ''' all at once. For example, if the top entry is channel 5 with SignalSettings and type ID 0,
    ''' asking with (5, SignalSettings, 0) gives False, while (6, SignalSettings, 0) gives True. An
    ''' empty stack always gives True.
    ''' </summary>
    Public Function ShouldAddUndo(ByVal ChannelID As Long, ByVal UndoType As GUIControls.UndoStateTypeENUM, ByVal TypeID As Integer) As Boolean
        If UndoList.Count = 0 Then Return True
        Dim curr As UndoClass = UndoList.Peek

        If UndoType <> curr.UndoType Then Return True
        If ChannelID <> curr.ChannelID Then Return True
        If TypeID <> curr.InternalTypeID Then Return True

        Return False
    End Function

    Public Sub DoUndo()
        If UndoList.Count > 0 Then
            ' While the project plays or records, an entry marked as stalling the engine is
            ' refused. Exit Sub leaves both stacks untouched and skips the refresh event.
            If UndoList.Peek.StallsEngine AndAlso Project.IsPlayingOrRecording Then
                MsgBox("Can't undo last action while playing", , "Easy audio mixer")
                Exit Sub
            End If

            Dim LastUndo As UndoClass = UndoList.Pop
            ' The opposite must be built before restoring, because it re-saves the project's
            ' current values. For a ChannelAdded state it also has to read the channel before the
            ' restore removes it.
            Dim opposite As UndoClass = CreateOppositeFromUndo(LastUndo)
            RedoList.Push(opposite)

            For Each st As UndoState.UndoState_ParentClass In LastUndo.States
                ' Restoring is called with -1 rather than a channel ID; the states used here that
                ' need a channel, such as ChannelAdded, read their own stored ChannelID.
                st.RestoreState(Project, -1)
            Next
        End If

        RaiseEvent evUpdateUndoRedoList()
    End Sub

    ''' <summary>
    ''' Builds the entry that reverses Undo, copying its identifying fields and converting each
    ''' state against the project as it is right now.
    ''' </summary>
    Private Function CreateOppositeFromUndo(ByVal Undo As UndoClass) As UndoClass
        Dim opposite As New UndoClass
        opposite.ChannelID = Undo.ChannelID
        opposite.InternalTypeID = Undo.InternalTypeID
        opposite.Title = Undo.Title
        opposite.UndoType = Undo.UndoType

        For Each st As UndoState.UndoState_ParentClass In Undo.States
            ' Channel add and remove are inverses of each other, so each one is swapped for the
            ' other type instead of being cloned. ChannelRemoved does not implement ICloneable and
            ' depends on this branch.
            If TypeOf st Is UndoState.ChannelRemoved Then
                Dim newst As New UndoState.ChannelAdded

                newst.SaveState(Project, st.ChannelID)
                opposite.States.Add(newst)
            ElseIf TypeOf st Is UndoState.ChannelAdded Then
                Dim newst As New UndoState.ChannelRemoved

                newst.SaveState(Project, st.ChannelID)
                opposite.States.Add(newst)
            Else
                ' Every other state type must implement ICloneable for this conversion.
                ' MemberwiseClone carries over settings such as AutomationID or AuxID, and
                ' SaveState then overwrites the captured data with current values.
                Dim cloneable As ICloneable = st
                Dim newst As UndoState.UndoState_ParentClass = cloneable.Clone

                newst.SaveState(Project, newst.ChannelID)
                opposite.States.Add(newst)
            End If
        Next

        Return opposite
    End Function

    Public Sub DoRedo()
        If RedoList.Count > 0 Then
            ' Mirrors DoUndo: the check, the pop, building the opposite before restoring, and then
            ' pushing that opposite back onto the undo stack.
            If RedoList.Peek.StallsEngine AndAlso Project.IsPlayingOrRecording Then
                MsgBox("Can't redo last action while playing", , "Easy audio mixer")
                Exit Sub
            End If

            Dim lastRedo As UndoClass = RedoList.Pop

            Dim newUndo As UndoClass = CreateOppositeFromUndo(lastRedo)
            UndoList.Push(newUndo)

            For Each st As UndoState.UndoState_ParentClass In lastRedo.States
                st.RestoreState(Project, -1)
            Next
        End If

        RaiseEvent evUpdateUndoRedoList()
        CheckRedoCount()
    End Sub

    ''' <summary>
    ''' Fires evDoBackup on every eleventh AddUndo. Calls one to ten only raise the count, and the
    ''' eleventh pushes it to 11, which is above 10, so the count resets to 0 and the event is
    ''' raised.
    ''' </summary>
    Private Sub pvRaiseBackupEvent()
        UndoCount += 1
        If UndoCount > 10 Then
            UndoCount = 0
            RaiseEvent evDoBackup()
        End If
    End Sub

    ''' <summary>
    ''' Stack.ToArray lists items from top to bottom, so arr(0) is the newest. Pushing from arr(99)
    ''' down to arr(0) keeps the hundred newest entries in their original order and drops the rest;
    ''' with 101 entries, the oldest one, arr(100), is discarded.
    ''' </summary>
    Private Sub CheckUndoCount()
        If UndoList.Count >= MaxUndoCount Then
            Dim arr As UndoClass() = UndoList.ToArray

            UndoList.Clear()

            For a As Integer = MaxUndoCount - 1 To 0 Step -1
                UndoList.Push(arr(a))
            Next
        End If
    End Sub

    Private Sub CheckRedoCount()

    End Sub
End Class

Namespace UndoState
#Region "States"
''' <summary>
''' Saves and restores the point list of one automation object, found by channel and AutomationID.
''' </summary>
Public Class AutomationEvents
    Inherits UndoState_ParentClass
    Implements ICloneable

    ''' <summary>
    ''' This is a shallow copy: the clone shares Points with the original until its own SaveState
    ''' assigns a fresh list.
    ''' </summary>
    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function

    Public AutomationID As Long

    Public Points As List(Of AudioEngine.AutomationClass.AutomationPointClass)

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim automation As AudioEngine.AutomationClass = Project.Util.GetAutomationObj(ChannelID, AutomationID)
        If automation Is Nothing Then Throw New Exception("Automation obj is empty, probably incorrect ID")

        ' The lock brackets the swap of the whole point list so the engine does not see it halfway
        ' through. The saved list object itself becomes the automation's list.
        automation.LockEventList()
        automation.Points = Points
        automation.UnLockEventList()

        Project.RaiseEvent_UpdateEventsView(Me, ChannelID)
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        ' Each point is cloned into a new list, so later edits to the live points do not change
        ' what was saved.
        Points = New List(Of AudioEngine.AutomationClass.AutomationPointClass)

        Dim automation As AudioEngine.AutomationClass = Project.Util.GetAutomationObj(ChannelID, AutomationID)
        If automation Is Nothing Then Throw New Exception("Automation obj is empty, probably incorrect ID")

        For Each pt As AudioEngine.AutomationClass.AutomationPointClass In automation.Points
            Points.Add(pt.Clone)
        Next
    End Sub

End Class

''' <summary>
''' Saves and restores the complete set of automation objects on an audio or MIDI channel. Any other
''' channel type saves an empty list and changes nothing on restore, although the redraw event is
''' still raised.
''' </summary>
Public Class AutomationListCopy
    Inherits UndoState_ParentClass
    Implements ICloneable

    Private ObjList As List(Of AudioEngine.AutomationClass)

    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim AudioChn As AudioChannel = chn

            ' This loop relies on Automation_Remove shrinking the channel's Automation collection;
            ' it keeps removing the first item until none are left.
            Do While AudioChn.Automation.Count > 0
                AudioChn.AudioEngineChannel.Automation_Remove(AudioChn.Automation(0))
            Loop

            For Each Obj As AudioEngine.AutomationClass In ObjList
                AudioChn.AudioEngineChannel.Automation_Add(Obj)
            Next
        ElseIf TypeOf chn Is MidiChannel Then
            Dim MidiChn As MidiChannel = chn

            Do While MidiChn.Automation.Count > 0
                MidiChn.AudioEngineChannel.Automation_Remove(MidiChn.Automation(0))
            Loop

            For Each Obj As AudioEngine.AutomationClass In ObjList
                MidiChn.AudioEngineChannel.Automation_Add(Obj)
            Next
        End If

        Project.RaiseEvent_RedrawEventsCtrl(Me, ChannelID)
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim chn As Object = Project.Channel(ChannelID)

        ObjList = New List(Of AudioEngine.AutomationClass)

        If TypeOf chn Is AudioChannel Then
            Dim AudioChn As AudioChannel = chn

            For Each Obj As AudioEngine.AutomationClass In AudioChn.Automation
                ' Each object is cloned when saved, so the stored list does not follow later edits
                ' to the channel.
                ObjList.Add(Obj.Clone)
            Next
        ElseIf TypeOf chn Is MidiChannel Then
            Dim MidiChn As MidiChannel = chn

            For Each Obj As AudioEngine.AutomationClass In MidiChn.Automation
                ObjList.Add(Obj.Clone)
            Next
        End If
    End Sub

End Class

''' <summary>
''' Saves one automation object by its ID and, on restore, puts the saved copy back into the slot
''' that has the same ID. ChannelRemoved also uses it to carry a channel's automation.
''' </summary>
Public Class AutomationObjCopy
    Inherits UndoState_ParentClass
    Implements ICloneable

    Public AutomationID As Long

    Public copyObj As AudioEngine.AutomationClass

    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim audioChn As AudioChannel = chn

            audioChn.AudioEngineChannel.Automation_LockChannel()

            ' Only the first object with a matching ID is replaced. If no object matches, the
            ' channel is left unchanged but is still unlocked and redrawn.
            For a As Integer = 0 To audioChn.Automation.Count - 1
                Dim obj As AudioEngine.AutomationClass = audioChn.Automation(a)

                If obj.ID = AutomationID Then
                    audioChn.Automation(a) = copyObj

                    Exit For
                End If
            Next

            audioChn.AudioEngineChannel.Automation_UnLockChannel()
        ElseIf TypeOf chn Is MidiChannel Then
            Dim midiChn As MidiChannel = chn

            midiChn.AudioEngineChannel.Automation_LockChannel()

            For a As Integer = 0 To midiChn.Automation.Count - 1
                Dim obj As AudioEngine.AutomationClass = midiChn.Automation(a)

                If obj.ID = AutomationID Then
                    midiChn.Automation(a) = copyObj

                    Exit For
                End If
            Next

            midiChn.AudioEngineChannel.Automation_UnLockChannel()
        End If

        Project.RaiseEvent_RedrawEventsCtrl(Me, ChannelID)
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim obj As AudioEngine.AutomationClass = Project.Util.GetAutomationObj(ChannelID, AutomationID)

        copyObj = obj.Clone
    End Sub

End Class

''' <summary>
''' Saves a clone of every aux send on an audio channel. Restoring runs in three passes: add the
''' sends that are missing, copy the saved settings into the sends that both sides share, and remove
''' the sends that were not saved. Other channel types throw on both save and restore.
''' </summary>
Public Class AuxList
    Inherits UndoState_ParentClass
    Implements ICloneable

    Private Sends As List(Of SendClass)

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        UndoType = GUIControls.UndoStateTypeENUM.AuxList

        Sends = New List(Of SendClass)

        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim audiochn As AudioChannel = chn

            For Each send As SendClass In audiochn.Sends
                Sends.Add(send.Clone)
            Next
        Else
            Throw New Exception("Can't save FX list of non audio channel")
        End If
    End Sub

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim audiochn As AudioChannel = chn

            'Add any new sends
            For Each saveSend As SendClass In Sends
                ' A saved send with no match on the channel is recreated with only its AuxID, and
                ' its connector is requested; the next pass then fills in its settings.
                Dim found As SendClass = pvChannelContainsSend(audiochn, saveSend.AuxID)

                If found Is Nothing Then
                    Dim newsend As New SendClass(Project)
                    newsend.AuxID = saveSend.AuxID

                    audiochn.Sends.Add(newsend)
                    Project.Audio.GetAuxiliarConnector(audiochn, newsend.AuxID, True)
                End If
            Next

            'Restore data
            For Each chnSend As SendClass In audiochn.Sends
                Dim savedSend As SendClass = pvContainsSend(chnSend.AuxID)

                If savedSend IsNot Nothing Then
                    ' Level, pan, pre-fader and mute are copied onto the channel's current aux
                    ' data before it is applied, so any other fields in that data keep their live
                    ' values.
                    Dim data As GUIControls.iAudioChannelDefinitions.AuxDataClass = audiochn.AuxData(chnSend.AuxID)

                    data.Level = savedSend.Level
                    data.Pan = savedSend.Pan
                    data.isPreFader = savedSend.IsPreFader
                    data.Muted = savedSend.Muted

                    audiochn.ChangeAuxSettings(chnSend.AuxID, data)
                End If
            Next

            'Remove any new ones
Start:
            ' After each removal the scan starts again, instead of continuing the enumeration that
            ' the removal has changed. For example, with sends 3, 7 and 9 on the channel and 3 and
            ' 9 saved, send 7 is removed, and the restarted scan finds nothing more to remove.
            For Each send As SendClass In audiochn.Sends
                If pvContainsSend(send.AuxID) Is Nothing Then
                    ' The aux connector is removed only when the aux channel can still be found;
                    ' the send is removed either way.
                    Dim aux As AudioChannel = Project.AudioChannel(send.AuxID)

                    If aux IsNot Nothing Then
                        Project.Audio.RemoveAuxiliarConnector(aux, audiochn)
                    End If
                    audiochn.Sends.Remove(send)

                    GoTo Start
                End If
            Next

            audiochn.RaiseEvent_UpdateAllAux()
        Else
            Throw New Exception("Can't save FX list of non audio channel")
        End If
    End Sub

    ''' <summary>
    ''' Searches the saved sends, while pvChannelContainsSend searches the channel's live sends.
    ''' Both return the first send with that AuxID, or Nothing.
    ''' </summary>
    Private Function pvContainsSend(ByVal AuxID As Long) As SendClass
        For Each snd As SendClass In Sends
            If snd.AuxID = AuxID Then Return snd
        Next

        Return Nothing
    End Function

    Private Function pvChannelContainsSend(ByVal Channel As AudioChannel, ByVal AuxID As Long) As SendClass
        For Each snd As SendClass In Channel.Sends
            If snd.AuxID = AuxID Then Return snd
        Next

        Return Nothing
    End Function

    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class

Public Class AuxSettings
    Inherits UndoState_ParentClass
    Implements ICloneable

    ''' <summary>
    ''' -1 marks an aux that has not been chosen yet; saving throws until a caller sets AuxID.
    ''' </summary>
    Public AuxID As Long = -1
    Public Level As Double
    Public Pan As Double

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        ' Uses the same undo type as AuxList.
        UndoType = GUIControls.UndoStateTypeENUM.AuxList

        If AuxID = -1 Then Throw New Exception("Set Auxiliar ID")

        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim audiochn As AudioChannel = chn
            Dim data As GUIControls.iAudioChannelDefinitions.AuxDataClass = audiochn.AuxData(AuxID)

            Level = data.Level
            Pan = data.Pan
        Else
            Throw New Exception("Can't save FX list of non audio channel")
        End If
    End Sub

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim audiochn As AudioChannel = chn
            Dim data As GUIControls.iAudioChannelDefinitions.AuxDataClass = audiochn.AuxData(AuxID)

            ' Only level and pan are written back; every other field of the channel's aux data
            ' keeps its current value.
            data.Level = Level
            data.Pan = Pan

            audiochn.ChangeAuxSettings(AuxID, data)
        Else
            Throw New Exception("Can't save FX list of non audio channel")
        End If
    End Sub

    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class

''' <summary>
''' Records that a channel was added, so restoring it deletes that channel again.
''' </summary>
Public Class ChannelAdded
    Inherits UndoState_ParentClass
    Implements ICloneable

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        ' Removes the channel by the ID stored at save time and ignores the ChannelID argument.
        Project.Edit.Track.RemoveChannel(Me.ChannelID)

        Project.RaiseEvent_UpdateTracksView(Me)
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Me.ChannelID = ChannelID
    End Sub

    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function

    Public Sub New()
        ' Marks the state as one that stalls the audio engine.
        StallsAudioEngine = True
    End Sub
End Class

Public Class ChannelFxTemplate
    Inherits UndoState_ParentClass
    Implements ICloneable

    Public EffectTemplate As String

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        UndoType = GUIControls.UndoStateTypeENUM.FxList

        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim audiochn As AudioChannel = chn
        Else
        End If

    End Sub

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim audiochn As AudioChannel = chn
            ' Only audio channels raise the properties-tab refresh; a MIDI channel is matched but
            ' left unchanged.
            Project.RaiseEvent_UpdateChannelPropertiesTab(Me, ChannelID)
        ElseIf TypeOf chn Is MidiChannel Then
            Dim midichn As MidiChannel = chn
        End If
    End Sub

    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class

''' <summary>
''' Captures the project's channel order as a list of channel IDs. The ChannelID argument is not
''' used.
''' </summary>
Public Class ChannelOrder
    Inherits UndoState_ParentClass
    Implements ICloneable

    Private OrderListCopy As List(Of Long)

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        ' The existing ChannelsOrder list is cleared and refilled rather than replaced, so
        ' anything holding a reference to it sees the restored order.
        Project.ChannelsOrder.Clear()
        Project.ChannelsOrder.AddRange(OrderListCopy)

        Project.RaiseEvent_UpdateTracksView(Me)
        ' -1 is passed so that the events view refreshes as a whole rather than for a single
        ' channel.
        Project.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        OrderListCopy = New List(Of Long)
        OrderListCopy.AddRange(Project.ChannelsOrder)
    End Sub

    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class

''' <summary>
''' Saves a channel's name and events colour. The name is restored through the track editor for
''' either channel type, and the colour is set directly on the channel.
''' </summary>
Public Class ChannelPropertiesChange
    Inherits UndoState_ParentClass
    Implements ICloneable

    Private wName As String
    Private wColor As Int32

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Project.Edit.Track.SetTrackName(ChannelID, wName)

        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim achn As AudioChannel = chn
            achn.EventsColorRGB = wColor
        ElseIf TypeOf chn Is MidiChannel Then
            Dim mchn As MidiChannel = chn
            mchn.EventsColorRGB = wColor
        End If

        Project.RaiseEvent_UpdateTracksView(Me)
        Project.RaiseEvent_UpdateEventsView(Me, ChannelID)
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Me.ChannelID = ChannelID
        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim achn As AudioChannel = chn
            wColor = achn.EventsColorRGB
            wName = achn.ChannelName
        ElseIf TypeOf chn Is MidiChannel Then
            Dim mchn As MidiChannel = chn
            wColor = mchn.EventsColorRGB
            wName = mchn.ChannelName
        End If
    End Sub

    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class

''' <summary>
''' Captures enough to rebuild a deleted channel: its own fields plus nested states for FX, signal
''' settings, events, aux sends and each automation object. Restoring brings the channel back under
''' its old ChannelID.
''' </summary>
Public Class ChannelRemoved
    Inherits UndoState_ParentClass

    Private IsAudioChannel As Boolean
    Private FXData As New FxListPlusVSTData
    Private SignalSettings As New ChannelSignalSettings
    Private Events As New EventsCopy
    Private Auxiliars As New AuxList
    ''' <summary>
    ''' Holds one AutomationObjCopy for each automation object, filled only when an audio channel is
    ''' saved.
    ''' </summary>
    Private AutomationStates As New List(Of AutomationObjCopy)

    Private wType As AudioChannel.AudioChannelType
    Private wInputID As Long = -1
    Private wInputVSTChannel As Integer = 0
    Private wOutputID As Long = -1
    Private IsMusicChannel As Boolean
    Private IsVideoAudio As Boolean
    Private wChannelNumber As Integer
    Private wChannelName As String = "Channel X"
    Private wEventsColorRGB As Integer = 1
    Private wTitleColorIndex As Integer = 1
    Private wHeightPixels As Integer

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        ' IsAudioChannel is set only when the saved channel was an audio channel, so every other
        ' channel is rebuilt as a MIDI track.
        If IsAudioChannel Then
            RestoreAudioTrack(Project)
        Else
            RestoreMidiTrack(Project)
        End If
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim chn As Object = Project.Channel(ChannelID)
        Me.ChannelID = ChannelID
        StallsAudioEngine = True

        If TypeOf chn Is AudioChannel Then
            IsAudioChannel = True
            SaveAudioChannelSettings(Project, chn)
        ElseIf TypeOf chn Is MidiChannel Then
            SaveMidiChannelSettings(Project, chn)
        End If
    End Sub

    Private Sub SaveAudioChannelSettings(ByVal Project As ProjectClass, ByVal chn As AudioChannel)
        'The easy ones

        FXData.UndoFolder = Project.Paths.UndoPath
        FXData.SaveState(Project, ChannelID)
        SignalSettings.SaveState(Project, ChannelID)
        Events.SaveState(Project, ChannelID)
        Auxiliars.SaveState(Project, ChannelID)

        With chn
            wInputID = .InputDeviceID

            wInputVSTChannel = .InputDeviceVSTChannel
            wOutputID = .OutputDeviceID

            wType = .Type
            wChannelNumber = .ChannelNumber
            wChannelName = .ChannelName
            wEventsColorRGB = .EventsColorRGB
            wTitleColorIndex = .TitleColorIndex
            IsVideoAudio = .IsVideoAudio

            IsMusicChannel = .IsMusicChannel
            wHeightPixels = .HeightPixels

            For Each SavObj As AudioEngine.AutomationClass In .Automation
                Dim Save As New AutomationObjCopy

                Save.AutomationID = SavObj.ID
                Save.SaveState(Project, ChannelID)

                AutomationStates.Add(Save)
            Next
        End With
    End Sub

    Private Sub SaveMidiChannelSettings(ByVal Project As ProjectClass, ByVal chn As MidiChannel)
        SignalSettings.SaveState(Project, ChannelID)
        Events.SaveState(Project, ChannelID)
        wChannelName = chn.ChannelName
        wEventsColorRGB = chn.EventsColorRGB
        wTitleColorIndex = chn.TitleColorIndex
    End Sub

    Private Sub RestoreAudioTrack(ByVal Project As ProjectClass)
        ' The track is recreated under the saved ChannelID. The plain fields are applied before
        ' the tracks view refresh, and the nested states are restored after the channel exists,
        ' because they look it up by that ID.
        If Project.Edit.Track.AddCustomAudioTrack(wType, ChannelID, wOutputID) Then
            Dim achn As AudioChannel = Project.AudioChannel(ChannelID)

            achn.ChannelName = wChannelName
            achn.ChannelNumber = wChannelNumber
            achn.EventsColorRGB = wEventsColorRGB
            achn.TitleColorIndex = wTitleColorIndex
            achn.IsVideoAudio = IsVideoAudio
            achn.IsMusicChannel = IsMusicChannel
            achn.InputDeviceVSTChannel = wInputVSTChannel
            achn.InputDeviceID = wInputID
            achn.SetHeight(wHeightPixels)

            Project.RaiseEvent_UpdateTracksView(Me)

            SignalSettings.RestoreState(Project, ChannelID)
            Events.RestoreState(Project, ChannelID)
            FXData.RestoreState(Project, ChannelID)
            Auxiliars.RestoreState(Project, ChannelID)

            achn.AudioEngineChannel.Automation_LockChannel()
            For Each autoState As AutomationObjCopy In AutomationStates
                ' The saved automation objects are added straight to the channel's list while it
                ' is locked, rather than through Automation_Add.
                achn.Automation.Add(autoState.copyObj)
            Next
            achn.AudioEngineChannel.Automation_UnLockChannel()
        Else
            ' If the track cannot be created, only this message is shown and none of the nested
            ' states are restored.
            MsgBox("Error restoring undo")
        End If
    End Sub

    Private Sub RestoreMidiTrack(ByVal Project As ProjectClass)
        ' As RestoreAudioTrack: the track comes back under its old ChannelID.
        Dim NewID As Long = Project.Edit.Track.AddNewMidiTrack()
        ' The channel is looked up by its new ID first; then its ID and its entry in ChannelsOrder
        ' are both overwritten with the old ID. The later lookups by ChannelID depend on both
        ' writes.
        Dim mchn As MidiChannel = Project.MidiChannel(NewID)
        mchn.ID = ChannelID
        Project.ChannelsOrder(Project.ChannelsOrder.IndexOf(NewID)) = ChannelID
        mchn.ChannelName = wChannelName
        mchn.EventsColorRGB = wEventsColorRGB
        mchn.TitleColorIndex = wTitleColorIndex

        Project.RaiseEvent_UpdateTracksView(Me)

        ' For a MIDI track, only the signal settings and events are restored.
        SignalSettings.RestoreState(Project, ChannelID)
        Events.RestoreState(Project, ChannelID)
    End Sub

    Public Sub New()
        StallsAudioEngine = True
    End Sub

End Class

''' <summary>
''' Saves pan, volume and name for both channel types, trim only for audio, and velocity and
''' transpose only for MIDI. Each restore raises the channel's properties update.
''' </summary>
Public Class ChannelSignalSettings
    Inherits UndoState_ParentClass
    Implements ICloneable


    Private wPan As Double
    Private wTrim As Double
    Private wVolume As Double
    Private wChannelName As String

    ''' <summary>
    ''' Defaults to 100 and keeps that value for audio channels, which never read or write it.
    ''' </summary>
    Private wVelocity As Integer = 100
    Private wTranspose As Integer

    Protected Overrides Sub pvSaveState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        UndoType = GUIControls.UndoStateTypeENUM.SignalSettings

        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim audiochn As AudioChannel = chn
            wPan = audiochn.Pan
            wTrim = audiochn.Trim
            wVolume = audiochn.Volume
            wChannelName = audiochn.ChannelName
        ElseIf TypeOf chn Is MidiChannel Then
            Dim Midichn As MidiChannel = chn
            wPan = Midichn.Pan
            wVolume = Midichn.Volume
            wChannelName = Midichn.ChannelName
            wVelocity = Midichn.Velocity
            wTranspose = Midichn.Transpose
        End If
    End Sub

    Protected Overrides Sub pvRestoreState(ByVal Project As ProjectClass, ByVal ChannelID As Long)
        Dim chn As Object = Project.Channel(ChannelID)

        If TypeOf chn Is AudioChannel Then
            Dim audiochn As AudioChannel = chn
            audiochn.Pan = wPan
            audiochn.Trim = wTrim
            audiochn.Volume = wVolume
            audiochn.ChannelName = wChannelName
            audiochn.RaiseEvent_UpdateProperties()
        ElseIf TypeOf chn Is MidiChannel Then
            Dim Midichn As MidiChannel = chn
            Midichn.Pan = wPan
            ' CInt rounds half to even, so a saved 2.5 becomes 2 and 3.5 becomes 4.
            Midichn.Volume = CInt(wVolume)
            Midichn.ChannelName = wChannelName
            Midichn.Velocity = wVelocity
            Midichn.Transpose = wTranspose
            Midichn.RaiseEvent_UpdateProperties()
        End If
    End Sub

    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class

#End Region


End Namespace
