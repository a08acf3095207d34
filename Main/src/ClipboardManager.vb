''' <summary>
''' Copy fills Clipboard; PrepareToPaste groups it by source channel and maps each group to a
''' destination channel; PasteAt then pastes those groups.
''' </summary>
Public Class ClipboardManager
    Public Project As ProjectClass
    Private ChannelOrder As New List(Of Int64)
    Private Clipboard As New List(Of ClipboardStorage_ParentClass)
    Private FirstEventBeatN As Double
    Public ProjectID As Int32
    Public ClipGroups As New List(Of ClipGroup)
#Region "Events"
    Event UpdateChannels(ByVal ChannelsList() As Int64)
    Event ClearSelection()
#End Region

    Public Class ClipGroup
        Implements System.IComparable(Of ClipGroup)

        Public Data As New List(Of ClipboardStorage_ParentClass)
        Public ChannelOrder As Int32
        Public SourceChannelID As Int64
        Public SourceChannelName As String
        Public SourceChanneType As ClipboardStorage_ParentClass.ChannelType_Enum
        Public DestChannelID As Int64
        Public Paste As Boolean    'Flag to channels that shouldnt be pasted - copied from AudioWindow. (when a selection is made with ctrl down)


        Public Function CompareTo(ByVal other As ClipGroup) As Integer Implements System.IComparable(Of ClipGroup).CompareTo
            ' Sorts groups in ascending channel order, which after PrepareToPaste is the offset
            ' from the first copied channel.
            Return ChannelOrder - other.ChannelOrder
        End Function
    End Class

#Region "Copy"
    Public Sub Copy(ByVal CutMode As Boolean, ByVal BrushMode As Boolean)
        Clipboard.Clear()

        ProjectID = Project.ProjectID

        Dim i As Int32
        Dim CutUndo As UndoClass
        Dim ChannelsAffected() As Int64
        If CutMode Then
            CutUndo = New UndoClass
            CutUndo.ChannelID = 0
            CutUndo.UndoType = Global.Main.UndoState.UndoStateTypeENUM.MultipleChannels
            CutUndo.Title = "cut"

            ' The upper bound is the channel count, so the array has one more slot than channels;
            ' unused entries stay 0 and are still passed with UpdateChannels.
            ReDim ChannelsAffected(Project.AudioChannels.Count + Project.MidiChannels.Count)
        End If

        'Copy Audio events
        For Each Channel As AudioChannel In Project.AudioChannels
            Dim ClipAE As New Clipboard_AudioEvents(Channel.ID)
            ClipAE.BrushCopyMode = BrushMode
            If ClipAE.CopySelectedEvents(Project, CutMode) Then
                ClipAE.ChannelOrder = Project.ChannelOrder(Channel.ID)
                Clipboard.Add(ClipAE)
                If CutMode Then
                    CutUndo.States.Add(ClipAE.UndoState)
                    ChannelsAffected(i) = Channel.ID
                    i += 1

                End If
            End If
        Next

        'Copy Midi events
        For Each Channel As MidiChannel In Project.MidiChannels
            Dim ClipME As New Clipboard_MidiEvents(Channel.ID)
            ClipME.BrushCopyMode = BrushMode

            If ClipME.CopySelectedEvents(Project, CutMode) Then
                ClipME.ChannelOrder = Project.ChannelOrder(Channel.ID)
                Clipboard.Add(ClipME)
                If CutMode Then
                    CutUndo.States.Add(ClipME.UndoState)
                    ChannelsAffected(i) = Channel.ID
                    i += 1
                End If
            End If
        Next

        'Copy Automation
        Dim Automation As List(Of AudioEngine.AutomationClass)
        For Each chan In Project.Channels
            If TypeOf chan Is AudioChannel Then
                Automation = CType(chan, AudioChannel).Automation
            ElseIf TypeOf chan Is MidiChannel Then
                Automation = CType(chan, MidiChannel).Automation
            End If

            For Each Auto As AudioEngine.AutomationClass In Automation
                ' Only visible automation is copied.
                If Auto.Visible Then
                    Dim ClipAu As New Clipboard_AutomationEvents(chan.ID)
                    ClipAu.Automation_ID = Auto.ID
                    ClipAu.BrushCopyMode = BrushMode

                    If ClipAu.CopySelectedEvents(Project, CutMode) Then
                        ClipAu.ChannelOrder = Project.ChannelOrder(chan.ID)
                        Clipboard.Add(ClipAu)
                        If CutMode Then
                            CutUndo.States.Add(ClipAu.UndoState)
                            ' A channel already listed from the audio or MIDI pass is not added
                            ' again.
                            If ChannelsAffected.Contains(chan.id) = False Then
                                ChannelsAffected(i) = chan.ID
                                i += 1
                            End If
                        End If
                    End If
                End If
            Next
        Next

        'NOTE that the data in the other channels will only be deleted after pasting (we need this to check Paste_Automation_MidiControllerNumber etc, when pasting in archived projects)
        'Not worried about extra space as users will typically copy only small lots out of a file - plus project file can be compacted etc
        If CutMode And i > 0 Then
            ' Undo is recorded only when at least one channel actually had events cut.
            Project.Undo.AddUndo(CutUndo)
            RaiseEvent UpdateChannels(ChannelsAffected)
        End If
    End Sub

    Public Sub Cut()
        ' Cutting is done with Copy(True, ...).
        Throw New Exception("ClipboardManager::Cut - Use Copy instead")
    End Sub

    ReadOnly Property HasData() As Boolean
        Get
            Return Clipboard.Count > 0
        End Get
    End Property

    Public Function PrepareToPaste(ByVal FirstChannelID As Int64) As Boolean
        'note that ' FirstChannelID=-1 = paste to original channel(s) (from alt+P)
        ClipGroups.Clear()

        'Flag to paste all events
        For Each Item As ClipboardStorage_ParentClass In Clipboard
            ' Resets the flags, since an earlier PrepareToPaste may have switched off some
            ' automation items.
            Item.Paste = True
        Next

        Dim x As Int32
        Dim BasePos As Int32
        ' 2^30 is the starting minimum for both scans; with an empty clipboard both stay at this
        ' value.
        BasePos = 1073741824
        FirstEventBeatN = 1073741824
        For Each Item As ClipboardStorage_ParentClass In Clipboard
            If Item.ChannelOrder < BasePos Then BasePos = Item.ChannelOrder

            ' The earliest event beat across all items becomes the anchor that PasteAt offsets
            ' every item from.
            If Item.GetFirstEventBeatN < FirstEventBeatN Then FirstEventBeatN = Item.GetFirstEventBeatN()

            Dim ClipGroup As ClipboardManager.ClipGroup
            ' One group per source channel, so audio or MIDI events and the automation of the same
            ' channel paste together.
            ClipGroup = pvGetClipGroup(Item.ChannelID)
            If ClipGroup Is Nothing Then
                ClipGroup = New ClipboardManager.ClipGroup
                ClipGroup.SourceChannelID = Item.ChannelID
                ClipGroup.SourceChannelName = Item.ChannelName
                ClipGroup.ChannelOrder = Item.ChannelOrder
                ClipGroup.SourceChanneType = Item.ChannelType
                ClipGroup.Paste = True
                If TypeOf Item Is Clipboard_AutomationEvents Then
                    CType(Item, Clipboard_AutomationEvents).PrepareToPaste()
                End If
                ClipGroups.Add(ClipGroup)
            End If
            ClipGroup.Data.Add(Item)
        Next

        For Each C As ClipboardManager.ClipGroup In ClipGroups
            ' After this, ChannelOrder is relative, with 0 for the leftmost copied channel.
            C.ChannelOrder -= BasePos
        Next

        'FirstChannelID= The ChannelID to paste from - when pasting events
        If FirstChannelID = -1 Then
            'If (AltP shortcut)
            If BasePos < Project.ChannelsOrder.Count Then
                'if clipboard channel exists - use this, in preference to the original source channel
                FirstChannelID = Project.ChannelsOrder(BasePos)
            Else
                Try
                    FirstChannelID = Project.ChannelsOrder(0)
                Catch ex As Exception
                    MsgBox("No channels available", vbOKOnly, "Paste")
                    Return True
                End Try
            End If
        End If

        ClipGroups.Sort()

        Dim FirstChannelClipOrder As Int32 = -1
        If FirstChannelID <> -1 Then FirstChannelClipOrder = Project.ChannelOrder(FirstChannelID)   'clipboard event to paste=0 etc

        Dim HasUnmappedGroup As Boolean
        HasUnmappedGroup = False
        For x = 0 To ClipGroups.Count - 1
            ' Destination position is the group's relative offset plus the target channel's
            ' position. Example: groups copied from positions 3 and 5 (BasePos 3) have offsets 0
            ' and 2; with the target at position 1 they map to positions 1 and 3.
            Dim i As Int32 = ClipGroups(x).ChannelOrder + FirstChannelClipOrder
            ' Groups that run past the last channel get DestChannelID -1, which PasteAt skips.
            If i > Project.ChannelsOrder.Count - 1 Then
                ClipGroups(x).DestChannelID = -1
                HasUnmappedGroup = True
            Else
                Select Case ClipGroups(x).SourceChanneType
                    Case ClipboardStorage_ParentClass.ChannelType_Enum.Audio
                        ' An audio group needs an audio channel, and if it carries audio events
                        ' that channel must be of Input type; a group holding only automation can
                        ' go to any audio channel.
                        If TypeOf Project.Channel(Project.ChannelsOrder(i)) Is AudioChannel Then
                            'check that AudioChannel can receive audio, if necessary
                            Dim NeedsAudio As Boolean = False
                            For Each Item In ClipGroups(x).Data
                                If Item.Type = ClipboardStorage_ParentClass.ClipboardType_Enum.AudioEvents Then
                                    NeedsAudio = True
                                    Exit For
                                End If
                            Next
                            If (NeedsAudio = False) OrElse _
                                (Project.AudioChannel(Project.ChannelsOrder(i)).Type = AudioChannel.AudioChannelType.Input) Then       'check for audio input
                                ClipGroups(x).DestChannelID = Project.ChannelsOrder(i)
                            Else
                                ' Jumps into the Else block so that an unsuitable audio channel is
                                ' handled the same way as a non-audio one.
                                GoTo SetError
                            End If
                        Else
SetError:
                            ClipGroups(x).DestChannelID = -1
                            ClipGroups(x).Paste = False
                            HasUnmappedGroup = True
                        End If
                    Case ClipboardStorage_ParentClass.ChannelType_Enum.Midi
                        If TypeOf Project.Channel(Project.ChannelsOrder(i)) Is MidiChannel Then
                            ClipGroups(x).DestChannelID = Project.ChannelsOrder(i)
                        Else
                            ClipGroups(x).DestChannelID = -1
                            ClipGroups(x).Paste = False
                            HasUnmappedGroup = True
                        End If
                End Select
            End If
        Next

        Dim ListAutoIDs As New List(Of Int64)
        'Identify automation to paste, and, crucially: populate Paste_Automation_MidiControllerNumber/Paste_Automation_Title - which may be used later to identify to which destination automation events should be pasted
        'This check is not normally necessary - unless copying from one project to another
        'Checks match of: MidiControllerNumber+DestinationID+AutomationType (if AutomationType is not set as Custom) - or matching Title
        'This must be done here - otherwise dialog boxes may appear in two places at once and the screen gets messed up, if dialog boxes are used to choose the destination automation
        For x = 0 To ClipGroups.Count - 1
            ListAutoIDs.Clear()
            For Each ClipboardItem In ClipGroups(x).Data
                If ClipboardItem.Type = ClipboardStorage_ParentClass.ClipboardType_Enum.Automation Then
                    Dim ItemAutomation As Clipboard_AutomationEvents = CType(ClipboardItem, Clipboard_AutomationEvents)
                    If ClipGroups(x).Paste = True Then
                        'First find the destination automation object
                        '(We must do this prior to trying to paste - or the PasteAt dialog might clash with other ones.
                        'Clear previously saved automation ID

                        ItemAutomation.PrepareToPaste()

                        Dim ChannelAutomationList As List(Of AudioEngine.AutomationClass)
                        ChannelAutomationList = Project.Util.GetChannelAutomationList(ClipGroups(x).DestChannelID)

                        ' Starts as not pasteable with no automation ID; only a matching
                        ' destination automation turns it back on.
                        ClipboardItem.Paste = False
                        ItemAutomation.Paste_Automation_ID = -1
                        If ChannelAutomationList IsNot Nothing Then
                            'Only returns null if destination channel does not exist (or not found)
                            For Each Auto As AudioEngine.AutomationClass In ChannelAutomationList
                                ' Name comparison is allowed here, and on a match the
                                ' destination's own type, destination ID, controller number and
                                ' title are copied into the Paste_Automation fields, so the later
                                ' match in PasteAt (without name comparison) finds that same
                                ' automation even when it was first matched only by title.
                                If util_MatchesAutomation(ClipboardItem, Auto, True) = True Then
                                    ItemAutomation.Paste_Automation_ID = Auto.ID
                                    ItemAutomation.Paste_Automation_DestinationID = Auto.DestinationID
                                    ItemAutomation.Paste_Automation_MidiControllerNumber = Auto.MidiControllerNumber
                                    ItemAutomation.Paste_Automation_Title = Project.Util.GetAutomationTitle(Auto)
                                    ItemAutomation.Paste_Automation_Type = Auto.AutomationType
                                    ClipboardItem.Paste = True
                                    ListAutoIDs.Add(Auto.ID)
                                    Exit For
                                End If
                            Next
                        End If
                    Else
                        ' Groups flagged not to paste have their automation items disabled and
                        ' their paste data cleared.
                        ClipboardItem.Paste = False
                        ItemAutomation.ClearPasteData()
                        CType(ClipboardItem, Clipboard_AutomationEvents).ClearPasteData()
                    End If
                End If
            Next
        Next

        ' False means at least one group has no usable destination; the groups that were mapped
        ' can still be pasted.
        Return Not HasUnmappedGroup
    End Function

    Public Function PasteAt(ByVal BeatPos As Double, ByVal OwnerWindow As Form, ByVal AllowDialogs As Boolean) As Boolean
        ' ClipGroups is filled only by PrepareToPaste, so it must run before PasteAt.
        If ClipGroups.Count = 0 Then
            MsgBox("Clipboard is Empty", vbOKOnly, "Easy audio mixer")
            Return True
        End If

        Dim ret As Boolean = True

        Dim i As Int32
        Dim FirstFlag As Boolean = True
        ' Same sizing as in Copy: one extra slot, and unused entries stay 0.
        Dim ChannelsAffected(ClipGroups.Count) As Int64

        Dim PasteUndo As New UndoClass
        PasteUndo.ChannelID = 0
        PasteUndo.UndoType = Global.Main.UndoState.UndoStateTypeENUM.MultipleChannels
        PasteUndo.Title = "paste"

        For Each Group As ClipGroup In ClipGroups
            If Group.DestChannelID <> -1 And Group.Paste = True Then

                ' Raised at most once, and only when some group is actually pasted.
                If FirstFlag Then
                    RaiseEvent ClearSelection()
                    FirstFlag = False
                End If
                ChannelsAffected(i) = Group.DestChannelID
                i += 1

                For Each Item As ClipboardStorage_ParentClass In Group.Data
                    Dim offsetBeatPos As Double
                    ' Keeps each item's distance from the earliest copied event. Example: items
                    ' starting at beats 8 and 12 pasted at beat 20 land at 20 and 24.
                    offsetBeatPos = Item.GetFirstEventBeatN - FirstEventBeatN + BeatPos
                    If Item.Paste Then
                        If Item.Type = ClipboardStorage_ParentClass.ClipboardType_Enum.Automation Then
                            Dim ChannelAutomationList As List(Of AudioEngine.AutomationClass)
                            ChannelAutomationList = Project.Util.GetChannelAutomationList(Group.DestChannelID)
                            Dim AutomationItem As Clipboard_AutomationEvents
                            AutomationItem = CType(Item, Clipboard_AutomationEvents)
                            Dim PastedFlag As Boolean = False

                            Dim DestAutomation As AudioEngine.AutomationClass = Nothing
                            For Each Auto As AudioEngine.AutomationClass In ChannelAutomationList
                                If util_MatchesAutomation(AutomationItem, Auto, False) = True Then
                                    DestAutomation = Auto
                                    Exit For
                                End If
                            Next

                            If DestAutomation IsNot Nothing Then
                                ' The state is saved before pasting, so that undo restores the
                                ' automation as it was before the paste.
                                Dim UndoAction As New UndoState.AutomationEvents
                                UndoAction.AutomationID = DestAutomation.ID
                                UndoAction.SaveState(Project, Group.DestChannelID)
                                PasteUndo.States.Add(UndoAction)

                                AutomationItem.PasteAt(Project, Group.DestChannelID, offsetBeatPos, DestAutomation.ID)
                                PastedFlag = True
                            End If

                            ' An automation item with no matching destination makes the result
                            ' False, while the other items are still pasted.
                            If PastedFlag = False Then
                                ret = False
                            End If

                        Else
                            ' Snapshot of the destination channel taken before the paste, for
                            ' undo.
                            Dim CopyState As New UndoState.EventsCopy
                            CopyState.SaveState(Project, Group.DestChannelID)
                            PasteUndo.States.Add(CopyState)
                            Item.PasteAt(Project, Group.DestChannelID, offsetBeatPos)
                        End If
                    End If
                Next

            End If
        Next

        If i > 0 Then
            ' Undo is added only if states were recorded, but channels are refreshed whenever a
            ' group was pasted.
            If PasteUndo.States.Count > 0 Then Project.Undo.AddUndo(PasteUndo)
            RaiseEvent UpdateChannels(ChannelsAffected)
        End If

        Return ret
    End Function

    Private Function pvGetClipGroup(ByVal ChannelID As Int64) As ClipGroup
        For Each G As ClipboardManager.ClipGroup In ClipGroups
            If G.SourceChannelID = ChannelID Then Return G
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on automation type, destination ID and MIDI controller number; when
    ''' UseNameComparison is True, a matching title is also enough.
    ''' </summary>
    Public Function util_MatchesAutomation(ByVal src As Clipboard_AutomationEvents, ByVal dest As AudioEngine.AutomationClass, ByVal UseNameComparison As Boolean) As Boolean
        'This is used when pasting Automation Events - to check if a destination automation exists where (at least some of) the source events could be pasted to)
        'It matches AutomationTypes etc rather than the automation.ID as in testing the Source project may come from an earlier (archived) version of easy audio mixer
        If dest.AutomationType = src.Paste_Automation_Type And dest.DestinationID = src.Paste_Automation_DestinationID And dest.MidiControllerNumber = src.Paste_Automation_MidiControllerNumber Then
            Return True
        End If

        'Or if the user created a custom automation with the same name in both Projects, where the AutomationTypes etc may not match
        If Project.Util.GetAutomationTitle(dest) = src.Paste_Automation_Title And UseNameComparison = True Then
            Return True
        End If

        Return False
    End Function
#End Region
End Class
