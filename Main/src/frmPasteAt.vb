''' <summary>
''' A dialog that lets the user decide where each clipboard group, its events and its automation
''' will land before pasting at the project cursor. On load it fills ComboBox1 with candidate first
''' channels and calls PrepareToPaste, then UpdateView rebuilds TreeView1 from
''' ProjectClass.Clipboard.ClipGroups, tagging each node with the clipboard object it shows.
''' Selecting a tree node fills ListBox1 with destination channels or automations, and picking a
''' list entry rewrites that mapping and rebuilds the tree. The Paste and Skip buttons toggle Paste
''' flags on the tagged objects, and these flags and the Paste_Automation_* fields on the shared
''' clipboard are the state the form edits. Project must be assigned before the form loads.
''' </summary>
Public Class frmPasteAt

    ''' <summary>
    ''' Must be set by the caller before Load; it supplies channel order, channel lookup, name and
    ''' title helpers and the cursor position used by btnPaste.
    ''' </summary>
    Public Project As ProjectClass

    ''' <summary>
    ''' Channel ID to preselect as first destination; if no audio or MIDI channel in ChannelsOrder
    ''' has this ID, PrepareToPaste is called with -1 instead.
    ''' </summary>
    Public StartChannelID As Long
    ''' <summary>
    ''' Becomes True once the user remaps a channel or automation through ListBox1, so that changing
    ''' the first channel can warn before those edits are reset; cleared after PrepareToPaste runs
    ''' again.
    ''' </summary>
    Private SettingsChanged As Boolean

    ''' <summary>
    ''' Pairs a channel name with its ID; ToString returns the caption, so the combo shows names
    ''' while the handler reads ID.
    ''' </summary>
    Private Class ComboBoxItem
        Public Caption As String
        Public ID As Long
        Public Overrides Function ToString() As String
            Return Caption
        End Function
        Public Sub New(ByVal Caption As String, ByVal ID As Long)
            Me.Caption = Caption
            Me.ID = ID
        End Sub
    End Class

    ''' <summary>
    ''' Changing the first channel re-runs PrepareToPaste with the new ID; when manual edits exist
    ''' the user may answer No, which returns without re-preparing.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If SettingsChanged Then
            If MsgBox("Modified settings will be restored to default." & vbCrLf _
                     & "Continue ?", MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation, "Change first channel") = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        ' Guards against no item being selected, e.g. when only ComboBox1.Text was set during
        ' Load.
        If ComboBox1.SelectedItem Is Nothing = False Then
            ProjectClass.Clipboard.PrepareToPaste(CType(ComboBox1.SelectedItem, ComboBoxItem).ID)
            SettingsChanged = False
            UpdateView()
        End If
    End Sub

    Private Sub frmPasteAt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim o As Object
        Dim ac As AudioChannel
        Dim mc As MidiChannel
        Dim StartChannelFound As Boolean

        ' Walks channels in project display order; only input audio channels are offered, while
        ' every MIDI channel is. An audio channel matching StartChannelID still counts as found
        ' and sets the combo text even if it is not an input channel.
        For i = 0 To Project.ChannelsOrder.Count - 1
            o = Project.Channel(Project.ChannelsOrder(i))

            If TypeOf o Is AudioChannel Then
                ac = CType(o, AudioChannel)
                If ac.Type = AudioChannel.AudioChannelType.Input Then
                    ComboBox1.Items.Add(New ComboBoxItem(ac.ChannelName, ac.ID))
                End If
                If ac.ID = StartChannelID Then
                    StartChannelFound = True
                    ComboBox1.Text = ac.ChannelName
                End If
            ElseIf TypeOf o Is MidiChannel Then
                mc = CType(o, MidiChannel)
                ComboBox1.Items.Add(New ComboBoxItem(mc.ChannelName, mc.ID))
                If mc.ID = StartChannelID Then
                    StartChannelFound = True
                    ComboBox1.Text = mc.ChannelName
                End If
            End If
        Next
        ' -1 is passed when StartChannelID matched no audio or MIDI channel in the order list.
        If StartChannelFound = False Then
            ProjectClass.Clipboard.PrepareToPaste(-1)
        Else
            ProjectClass.Clipboard.PrepareToPaste(StartChannelID)
        End If
        UpdateView()
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree from the clipboard groups. Group nodes are tagged with the
    ''' ClipGroup, the Events node and each automation title node with their storage object, while
    ''' the Automation header has no Tag. It also changes clipboard state: automation clips whose
    ''' target is missing or already claimed get Paste set to False.
    ''' </summary>
    Private Sub UpdateView()
        Dim cg As ClipboardManager.ClipGroup
        Dim nm As TreeNode, NodeParent As TreeNode
        Dim EventsNode As TreeNode
        Dim ch As Integer
        Dim ClipAutomation As Clipboard_AutomationEvents
        Dim AutoTitle As String
        Dim AutoFound As Boolean
        Dim ReceiveAutoList As List(Of AudioEngine.AutomationClass)
        Dim ClipStorage As ClipboardStorage_ParentClass
        Dim ch2 As Integer
        Dim GoodEvent As Boolean

        TreeView1.Nodes.Clear()
        TreeView1.BeginUpdate()

        'Loop through each clipboard
        For Each cg In ProjectClass.Clipboard.ClipGroups
            'Main node: Add source channel name
            nm = TreeView1.Nodes.Add(cg.SourceChannelName)
            NodeParent = Nothing
            ' GoodEvent carries the group's Paste state down to child icons; an unmapped group
            ' forces it False so every child shows as skipped.
            GoodEvent = cg.Paste
            nm.Tag = cg

            SetNodeImage(nm, cg.Paste)

            ' A positive DestChannelID means the group is mapped; util_UnMapChannel stores -1.
            If cg.DestChannelID > 0 Then
                nm.Text &= "... to ... " & Project.Util.GetChannelName(cg.DestChannelID)
            Else
                nm.Text &= "... to ... [unmapped]"
                SetNodeImage(nm, False)
                GoodEvent = False
            End If

            'Add all events
            For ch = 0 To cg.Data.Count - 1
                ClipStorage = cg.Data.Item(ch)
                If ClipStorage.Type = ClipboardStorage_ParentClass.ClipboardType_Enum.AudioEvents Or _
                   ClipStorage.Type = ClipboardStorage_ParentClass.ClipboardType_Enum.MidiEvents Then
                    EventsNode = nm.Nodes.Add("Events")
                    SetNodeImage(EventsNode, GoodEvent And ClipStorage.Paste)
                    EventsNode.Tag = ClipStorage
                    Exit For
                End If
            Next

            ' Destination automation IDs already claimed within this group; a second clip pointing
            ' at the same ID is declined instead of sharing it.
            Dim UsedAutomation As New List(Of Long)
            UsedAutomation.Clear()

            'Get all automation for destination channel
            ReceiveAutoList = Project.Util.GetChannelAutomationList(cg.DestChannelID)

            'Add automation
            For ch = 0 To cg.Data.Count - 1
                ClipStorage = cg.Data.Item(ch)
                If ClipStorage.Type <> ClipboardStorage_ParentClass.ClipboardType_Enum.Automation Then Continue For

                'Add header node once
                If NodeParent Is Nothing Then
                    NodeParent = nm.Nodes.Add("Automation")
                    NodeParent.ImageIndex = 2
                    NodeParent.SelectedImageIndex = 2
                End If

                'Add automation title
                ClipAutomation = CType(ClipStorage, Clipboard_AutomationEvents)
                Dim AutoNode As TreeNode = NodeParent.Nodes.Add(ClipAutomation.Automation_Title)
                SetNodeImage(AutoNode, GoodEvent And ClipAutomation.Paste)

                'Check if automation exists in destination
                AutoFound = False

                ' Example: two clip automations both with Paste_Automation_ID 7 in one group; the
                ' first adds 7 to UsedAutomation and shows mapped, the second reaches the Else
                ' branch, gets Paste False and shows [unmapped].
                If cg.DestChannelID > 0 Then
                    For ch2 = 0 To ReceiveAutoList.Count - 1
                        If ClipAutomation.Paste_Automation_ID = ReceiveAutoList(ch2).ID Then

                            'Automation already pasted in another channel ?
                            If UsedAutomation.Contains(ReceiveAutoList(ch2).ID) = False Then
                                UsedAutomation.Add(ReceiveAutoList(ch2).ID)
                                AutoTitle = Project.Util.GetAutomationTitle(ReceiveAutoList(ch2))
                                AutoFound = True
                                Exit For
                            Else
                                'Automation already linked, decline automation to avoid badly matching automation
                                ClipAutomation.Paste = False
                            End If
                        End If
                    Next
                Else
                    ' Clip automation in an unmapped group is switched off in the clipboard
                    ' itself, not only in the display.
                    ClipAutomation.Paste = False
                End If

                ' AutoTitle is only assigned when a match was found, so it is read only in this
                ' branch.
                If AutoFound Then
                    AutoNode.Text &= " ...to... " & AutoTitle
                Else
                    SetNodeImage(AutoNode, False)
                    AutoNode.Text &= " ...to... [unmapped]"
                End If
                ' The Tag lets AfterSelect and the buttons reach the storage; this node's
                ' Parent.Parent is the group node.
                AutoNode.Tag = ClipStorage
            Next

        Next

        TreeView1.EndUpdate()
        TreeView1.ExpandAll()

    End Sub

    ''' <summary>
    ''' Image 0 marks an item that will be pasted and 1 one that will be skipped; copying to
    ''' SelectedImageIndex keeps the icon unchanged when the node is selected.
    ''' </summary>
    Private Sub SetNodeImage(ByVal Node As TreeNode, ByVal Checked As Boolean)
        If Checked Then
            Node.ImageIndex = 0
        Else
            Node.ImageIndex = 1
        End If
        Node.SelectedImageIndex = Node.ImageIndex
    End Sub

    ''' <summary>
    ''' ListBox1 is cleared on every selection. A group node lists channels, an automation title
    ''' node lists automations of the group found two levels up (title, header, group), and an
    ''' Events node leaves the list empty.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        ListBox1.Items.Clear()
        If e.Node.Tag Is Nothing Then Exit Sub

        ' Automation storage also passes the ClipboardStorage_ParentClass test, so its own check
        ' must come before that branch.
        If TypeOf e.Node.Tag Is ClipboardManager.ClipGroup Then

            'Select a clipboard, so select a destination channel instead of automations
            pvUpdateAvailableChannels(CType(e.Node.Tag, ClipboardManager.ClipGroup))

        ElseIf TypeOf e.Node.Tag Is Clipboard_AutomationEvents Then
            Dim DestChannelID As Long = CType(e.Node.Parent.Parent.Tag, ClipboardManager.ClipGroup).DestChannelID

            'Select automation event
            pvUpdateAvailableAutomations(CType(e.Node.Tag, Clipboard_AutomationEvents), DestChannelID)

        ElseIf TypeOf e.Node.Tag Is ClipboardStorage_ParentClass Then

            'Select one event

        End If

    End Sub

    ''' <summary>
    ''' Offers every channel in ChannelsOrder, audio of any type and MIDI alike; a trailing * marks
    ''' a channel that is already the destination of a group still set to paste. The Tag keeps the
    ''' channel object so the list handler can tell channels from automations by type.
    ''' </summary>
    Private Sub pvUpdateAvailableChannels(ByVal Group As ClipboardManager.ClipGroup)
        Dim Channel As Object
        Dim Item As ListBoxItem
        Dim s As String
        For Each ID As Long In Project.ChannelsOrder
            Channel = Project.Channel(ID)
            s = ""
            If util_DestChannelIsAlreadyMapped(ID) Then s = "*"
            Item = New ListBoxItem(Project.Util.GetChannelName(ID) & s, Channel)
            ListBox1.Items.Add(Item)
        Next
    End Sub

    ''' <summary>
    ''' List entry carrying a display caption plus the channel or automation object it stands for.
    ''' </summary>
    Private Class ListBoxItem
        Public Caption As String
        Public Tag As Object
        Public Overrides Function ToString() As String
            Return Caption
        End Function
        Public Sub New(ByVal Caption As String, ByVal Tag As Object)
            Me.Caption = Caption
            Me.Tag = Tag
        End Sub
    End Class

    ''' <summary>
    ''' The action depends on the type of the selected entry's Tag, and the tree node's Tag is cast
    ''' to match; this holds because the list was filled from that node's type in AfterSelect.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        Dim sel As ListBoxItem
        Dim o As Object

        If ListBox1.SelectedItem Is Nothing Then Exit Sub
        If TreeView1.SelectedNode Is Nothing Then Exit Sub

        sel = CType(ListBox1.SelectedItem, ListBoxItem)
        o = sel.Tag

        If TypeOf o Is AudioChannel OrElse TypeOf o Is MidiChannel Then
            'User selected destination channel
            ChangeGroupDestChannel(CType(TreeView1.SelectedNode.Tag, ClipboardManager.ClipGroup), o)
            SettingsChanged = True
            UpdateView()

        ElseIf TypeOf o Is AudioEngine.AutomationClass Then
            'User selected destination automation
            ChangeAutomationDest(CType(TreeView1.SelectedNode.Tag, Clipboard_AutomationEvents), _
                                 CType(o, AudioEngine.AutomationClass))
            SettingsChanged = True
            UpdateView()
        End If

    End Sub

    ''' <summary>
    ''' Keeps each destination automation claimed by at most one pasting clip: any clip already
    ''' holding DestAuto loses its paste data and is disabled, then Auto copies DestAuto's
    ''' identifying fields and is enabled.
    ''' </summary>
    Private Sub ChangeAutomationDest(ByVal Auto As Clipboard_AutomationEvents, _
                                ByVal DestAuto As AudioEngine.AutomationClass)

        ' util_IsAutoUsed searches every group, so the previous holder may sit in a different
        ' group.
        Dim ca As Clipboard_AutomationEvents = util_IsAutoUsed(DestAuto.ID)
        If ca Is Nothing = False Then
            ca.ClearPasteData()
            ca.Paste = False
        End If

        Auto.Paste = True
        Auto.Paste_Automation_DestinationID = DestAuto.DestinationID
        Auto.Paste_Automation_MidiControllerNumber = DestAuto.MidiControllerNumber
        Auto.Paste_Automation_Title = Project.Util.GetAutomationTitle(DestAuto)
        Auto.Paste_Automation_Type = DestAuto.AutomationType
        Auto.Paste_Automation_ID = DestAuto.ID
    End Sub

    ''' <summary>
    ''' If the chosen channel already receives a pasting group, the user is asked; Yes unmaps those
    ''' groups and No leaves everything unchanged. The group then points at the channel, its audio
    ''' or MIDI events are enabled only if they match the channel kind, and each automation clip is
    ''' remapped automatically.
    ''' </summary>
    Private Sub ChangeGroupDestChannel(ByVal Group As ClipboardManager.ClipGroup, ByVal DestChannel As Object)
        Dim ac As AudioChannel = Nothing
        Dim mc As MidiChannel = Nothing

        If TypeOf DestChannel Is AudioChannel Then
            ac = CType(DestChannel, AudioChannel)

            If util_DestChannelIsAlreadyMapped(ac.ID) Then
                If MsgBox("Channel already mapped. Change current settings ?", _
                          MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation, "Easy audio mixer") = MsgBoxResult.No Then Exit Sub
                util_UnMapChannel(ac.ID)
            End If

        Else
            mc = CType(DestChannel, MidiChannel)

            If util_DestChannelIsAlreadyMapped(mc.ID) Then
                If MsgBox("Channel already mapped. Change current settings ?", _
                         MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation, "Easy audio mixer") = MsgBoxResult.No Then Exit Sub
                util_UnMapChannel(mc.ID)
            End If
        End If

        'Change group destination
        If ac Is Nothing Then
            Group.DestChannelID = mc.ID
        Else
            Group.DestChannelID = ac.ID
        End If

        'Change current events behavior
        Dim UsedAutomation As New List(Of Long)

        For Each ClipStorage As ClipboardStorage_ParentClass In Group.Data
            If TypeOf ClipStorage Is Clipboard_AudioEvents Then
                ' Audio events stay enabled only when the destination is an audio channel.
                ClipStorage.Paste = ac Is Nothing = False
            ElseIf TypeOf ClipStorage Is Clipboard_MidiEvents Then
                ClipStorage.Paste = mc Is Nothing = False
            ElseIf TypeOf ClipStorage Is Clipboard_AutomationEvents Then
                ' Disabled first and re-enabled only when a matching, unclaimed destination
                ' automation is found.
                ClipStorage.Paste = False

                Dim AutoList As List(Of AudioEngine.AutomationClass)
                If ac Is Nothing Then
                    AutoList = mc.Automation
                Else
                    AutoList = ac.Automation
                End If

                'Add automation to automation list
                For Each Auto As AudioEngine.AutomationClass In AutoList
                    If UsedAutomation.Contains(Auto.ID) = False Then
                        If ProjectClass.Clipboard.util_MatchesAutomation(CType(ClipStorage, Clipboard_AutomationEvents), _
                                                                   Auto, True) Then
                            Dim CA As Clipboard_AutomationEvents = CType(ClipStorage, Clipboard_AutomationEvents)
                            CA.Paste_Automation_DestinationID = Auto.DestinationID
                            CA.Paste_Automation_ID = Auto.ID
                            CA.Paste_Automation_MidiControllerNumber = Auto.MidiControllerNumber
                            CA.Paste_Automation_Title = Project.Util.GetAutomationTitle(Auto)
                            CA.Paste_Automation_Type = Auto.AutomationType
                            UsedAutomation.Add(Auto.ID)
                            ClipStorage.Paste = True
                            ' Each clip takes the first match in the channel's automation order.
                            Exit For
                        End If
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Every group still set to paste into ChannelID is disabled along with all its storage and
    ''' given DestChannelID -1 so it shows [unmapped]; its automation clips also lose their paste
    ''' data. Groups already skipped keep their destination.
    ''' </summary>
    Private Sub util_UnMapChannel(ByVal ChannelID As Long)
        For Each Group As ClipboardManager.ClipGroup In ProjectClass.Clipboard.ClipGroups
            If Group.Paste AndAlso Group.DestChannelID = ChannelID Then
                Group.Paste = False
                Group.DestChannelID = -1
                For Each ClipStorage As ClipboardStorage_ParentClass In Group.Data
                    ClipStorage.Paste = False
                    If TypeOf ClipStorage Is Clipboard_AutomationEvents Then
                        Dim CA As Clipboard_AutomationEvents = CType(ClipStorage, Clipboard_AutomationEvents)
                        CA.ClearPasteData()
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only groups with Paste True count, so a skipped group aimed at ID does not mark the channel
    ''' as mapped.
    ''' </summary>
    Private Function util_DestChannelIsAlreadyMapped(ByVal ID As Long) As Boolean
        For Each Group As ClipboardManager.ClipGroup In ProjectClass.Clipboard.ClipGroups
            If Group.Paste AndAlso Group.DestChannelID = ID Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Nothing is listed for an unmapped group or when the ID resolves to neither a MIDI nor an
    ''' audio channel.
    ''' </summary>
    Private Sub pvUpdateAvailableAutomations(ByVal Clip As Clipboard_AutomationEvents, ByVal DestChannelID As Long)
        If DestChannelID = -1 Then Exit Sub

        Dim Channel As Object
        Dim AutoList As List(Of AudioEngine.AutomationClass)

        Channel = Project.Channel(DestChannelID)
        If TypeOf Channel Is MidiChannel Then
            AutoList = CType(Channel, MidiChannel).Automation
        ElseIf TypeOf Channel Is AudioChannel Then
            AutoList = CType(Channel, AudioChannel).Automation
        Else
            Exit Sub
        End If

        Dim s As String
        For Each Auto As AudioEngine.AutomationClass In AutoList
            ' The automation the clip already targets is left out; * marks one claimed by any
            ' pasting clip in any group.
            If Auto.ID <> Clip.Paste_Automation_ID Then
                s = ""
                If util_IsAutoUsed(Auto.ID) IsNot Nothing Then s = "*"
                ListBox1.Items.Add(New ListBoxItem(Project.Util.GetAutomationTitle(Auto) & s, Auto))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the first enabled automation clip, across all groups, that targets AutomationID, or
    ''' Nothing if none does.
    ''' </summary>
    Private Function util_IsAutoUsed(ByVal AutomationID As Long) As Clipboard_AutomationEvents
        For Each CG As ClipboardManager.ClipGroup In ProjectClass.Clipboard.ClipGroups
            For Each CS As ClipboardStorage_ParentClass In CG.Data
                If TypeOf CS Is Clipboard_AutomationEvents Then
                    Dim CA As Clipboard_AutomationEvents = CType(CS, Clipboard_AutomationEvents)
                    If CA.Paste_Automation_ID = AutomationID And CA.Paste Then
                        Return CA
                    End If
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Enabling one item inside a skipped group first turns off all its siblings, so only that item
    ''' is pasted; a group already set to paste keeps its children's flags.
    ''' </summary>
    Private Sub EnableGroupForSingleClip(ByVal Group As ClipboardManager.ClipGroup)
        If Group.Paste = False Then
            For Each CS As ClipboardStorage_ParentClass In Group.Data
                CS.Paste = False
            Next
            Group.Paste = True
        End If
    End Sub

    ''' <summary>
    ''' Validates the selected item before enabling it: events need a mapped group whose destination
    ''' kind matches, automation needs a positive Paste_Automation_ID. Events nodes sit directly
    ''' under the group node and automation title nodes two levels below it, hence the different
    ''' Parent chains.
    ''' </summary>
    Private Sub btnPasteSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPasteSelected.Click
        Dim o As Object
        Dim cg As ClipboardManager.ClipGroup
        Dim cs As ClipboardStorage_ParentClass

        If TreeView1.SelectedNode Is Nothing Then Exit Sub
        o = TreeView1.SelectedNode.Tag
        If o Is Nothing Then Exit Sub

        If TypeOf o Is Clipboard_AudioEvents Then
            cg = CType(TreeView1.SelectedNode.Parent.Tag, ClipboardManager.ClipGroup)
            cs = CType(o, ClipboardStorage_ParentClass)

            If cg.DestChannelID > 0 Then
                If TypeOf Project.Channel(cg.DestChannelID) Is AudioChannel Then
                    EnableGroupForSingleClip(cg)
                    cs.Paste = True
                Else
                    ' The item is explicitly disabled when its kind does not match the destination
                    ' channel.
                    cs.Paste = False
                    MsgBox("Can't paste audio events to a Midi channel", MsgBoxStyle.OkOnly, "Invalid argument")
                End If
            Else
                MsgBox("Group not mapped", MsgBoxStyle.OkOnly, "Easy audio mixer")
            End If
        ElseIf TypeOf o Is Clipboard_MidiEvents Then
            cg = CType(TreeView1.SelectedNode.Parent.Tag, ClipboardManager.ClipGroup)
            cs = CType(o, ClipboardStorage_ParentClass)

            If cg.DestChannelID > 0 Then
                If TypeOf Project.Channel(cg.DestChannelID) Is MidiChannel Then
                    EnableGroupForSingleClip(cg)
                    cs.Paste = True
                Else
                    cs.Paste = False
                    MsgBox("Can't paste midi events to an Audio channel", MsgBoxStyle.OkOnly, "Invalid argument")
                End If
            Else
                MsgBox("Group not mapped", MsgBoxStyle.OkOnly, "Easy audio mixer")
            End If
        ElseIf TypeOf o Is Clipboard_AutomationEvents Then
            Dim ca As Clipboard_AutomationEvents
            cg = CType(TreeView1.SelectedNode.Parent.Parent.Tag, ClipboardManager.ClipGroup)
            ca = CType(o, Clipboard_AutomationEvents)

            If ca.Paste_Automation_ID > 0 Then
                EnableGroupForSingleClip(cg)
                ca.Paste = True
            Else
                MsgBox("Automation not mapped", MsgBoxStyle.OkOnly, "Easy audio mixer")
            End If
        ElseIf TypeOf o Is ClipboardManager.ClipGroup Then
            Dim CG2 As ClipboardManager.ClipGroup = CType(o, ClipboardManager.ClipGroup)
            If CG2.DestChannelID > 0 Then
                ' Enabling a group node sets only the group flag; child flags keep their current
                ' values.
                CG2.Paste = True
            Else
                MsgBox("Group not mapped", MsgBoxStyle.OkOnly, "Easy audio mixer")
            End If
        End If

        ' The selection is cleared because UpdateView rebuilds every node.
        TreeView1.SelectedNode = Nothing
        UpdateView()
    End Sub

    ''' <summary>
    ''' A group node disables only the group flag; any other tagged node is treated as storage and
    ''' disabled. The Automation header has no Tag and is ignored.
    ''' </summary>
    Private Sub btnSkipSelected_Click(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) Handles btnSkipSelected.Click
        Dim o As Object, cs As ClipboardStorage_ParentClass
        Dim cg As ClipboardManager.ClipGroup

        If TreeView1.SelectedNode Is Nothing Then Exit Sub
        o = TreeView1.SelectedNode.Tag
        If o Is Nothing Then Exit Sub

        If TypeOf o Is ClipboardManager.ClipGroup Then
            cg = CType(o, ClipboardManager.ClipGroup)
            cg.Paste = False
        Else
            cs = CType(o, ClipboardStorage_ParentClass)
            cs.Paste = False
        End If
        UpdateView()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closing does not undo any Paste flags or mappings already changed on the clipboard.
        Me.Close()
    End Sub

    Private Sub btnPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaste.Click
        ' Hands the current mappings to the clipboard to paste at the project cursor, passing this
        ' form, then closes the dialog.
        ProjectClass.Clipboard.PasteAt(Project.Cursor.Position, Me, False)
        Me.Close()
    End Sub

End Class
