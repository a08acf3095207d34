''' <summary>
''' Lists a channel's automation lanes, shows or hides each one, and adds or removes lanes. Each
''' add or remove is one undo step. One window per channel: LoadedForms holds the open ones.
''' </summary>
Public Class frmChnAutomationSetup

    ''' <summary>
    ''' Each window adds itself here in Load and removes itself in FormClosed, so the list holds
    ''' only windows that have loaded and not yet closed.
    ''' </summary>
    Public Shared LoadedForms As New List(Of frmChnAutomationSetup)

    ''' <summary>
    ''' Project and ChannelID must both be set before the form loads, because Load reads the channel
    ''' name and UpdateView reads the channel's lanes.
    ''' </summary>
    Public Project As ProjectClass
    Public ChannelID As Long

    ' Set while the lists are being filled, so ItemCheck does not write the lanes back.
    Private Filling As Boolean

    ''' <summary>
    ''' A lane that can be added: its type and, for sends, the aux channel it sends to.
    ''' </summary>
    Private Class AutomationItem
        Public Caption As String
        Public AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM
        Public DestinationID As Long
        Public Overrides Function ToString() As String
            Return Caption
        End Function
        Public Sub New(ByVal Caption As String, ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM, ByVal DestinationID As Long)
            Me.Caption = Caption
            Me.AutomationType = AutomationType
            Me.DestinationID = DestinationID
        End Sub
    End Class

    Private Sub frmChnAutomationSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadedForms.Add(Me)
        Me.Text = "Automation [" & Project.Util.GetChannelName(ChannelID) & "]"
        UpdateView()
    End Sub

    Private Sub frmChnAutomationSetup_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        LoadedForms.Remove(Me)
    End Sub

    ''' <summary>
    ''' UpdateView rebuilds both lists from the channel's current lanes, and each lane's check mark
    ''' comes from its Visible flag. If the channel has no lane list, both lists are left as they
    ''' were.
    ''' </summary>
    Private Sub UpdateView()
        Dim AutoList As List(Of AudioEngine.AutomationClass) = Project.Util.GetChannelAutomationList(ChannelID)
        If AutoList Is Nothing Then Exit Sub

        Filling = True
        lstAutomation.Items.Clear()
        For Each Auto As AudioEngine.AutomationClass In AutoList
            lstAutomation.Items.Add(New ListBoxItem(Project.Util.GetAutomationTitle(Auto), Auto), Auto.Visible)
        Next

        ' Only the lanes the channel does not have yet are offered.
        cmbAdd.Items.Clear()
        For Each Itm As AutomationItem In pvAvailableAutomation()
            Dim Found As Boolean = False
            For Each Auto As AudioEngine.AutomationClass In AutoList
                ' A lane matches an item only when both its type and its DestinationID agree.
                ' Non-send items use DestinationID 0, so a Volume lane hides the Volume item, but
                ' a Send lane to aux 5 hides only the Send item whose DestinationID is 5.
                If Auto.AutomationType = Itm.AutomationType AndAlso Auto.DestinationID = Itm.DestinationID Then Found = True
            Next
            If Not Found Then cmbAdd.Items.Add(Itm)
        Next
        ' The first remaining item is preselected, so Add works without picking one. When every
        ' lane already exists, the combo is empty and Add is disabled.
        If cmbAdd.Items.Count > 0 Then cmbAdd.SelectedIndex = 0
        btnAdd.Enabled = cmbAdd.Items.Count > 0
        Filling = False
    End Sub

    ''' <summary>
    ''' Audio channels offer volume, pan, trim and a level and pan lane per send; MIDI channels
    ''' offer volume, pan and velocity.
    ''' </summary>
    Private Function pvAvailableAutomation() As List(Of AutomationItem)
        Dim L As New List(Of AutomationItem)
        ' The channel is typed as Object and tested by type. A channel that is neither an
        ' AudioChannel nor a MidiChannel is offered only Volume and Pan.
        Dim chn As Object = Project.Channel(ChannelID)

        L.Add(New AutomationItem("Volume", AudioEngine.AutomationClass.AutomationType_ENUM.Volume, 0))
        L.Add(New AutomationItem("Pan", AudioEngine.AutomationClass.AutomationType_ENUM.Pan, 0))
        If TypeOf chn Is AudioChannel Then
            L.Add(New AutomationItem("Trim", AudioEngine.AutomationClass.AutomationType_ENUM.Trim, 0))
            ' Each send adds two items, so an audio channel with two sends offers 3 + 2×2 = 7
            ' items.
            For Each s As SendClass In CType(chn, AudioChannel).Sends
                Dim AuxName As String = Project.Util.GetChannelName(s.AuxID)
                L.Add(New AutomationItem("Send level [" & AuxName & "]", AudioEngine.AutomationClass.AutomationType_ENUM.Send, s.AuxID))
                L.Add(New AutomationItem("Send Pan [" & AuxName & "]", AudioEngine.AutomationClass.AutomationType_ENUM.SendPan, s.AuxID))
            Next
        ElseIf TypeOf chn Is MidiChannel Then
            L.Add(New AutomationItem("Velocity", AudioEngine.AutomationClass.AutomationType_ENUM.Velocity, 0))
        End If
        Return L
    End Function

    ''' <summary>
    ''' Tag is the channel's AutomationClass.
    ''' </summary>
    Private Class ListBoxItem
        Public Caption As String
        Public Tag As AudioEngine.AutomationClass
        Public Overrides Function ToString() As String
            Return Caption
        End Function
        Public Sub New(ByVal Caption As String, ByVal Tag As AudioEngine.AutomationClass)
            Me.Caption = Caption
            Me.Tag = Tag
        End Sub
    End Class

    Private Sub lstAutomation_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstAutomation.ItemCheck
        If Filling Then Exit Sub
        ' The ItemCheck event fires before the check state changes, so e.NewValue is used. The
        ' lane's Visible flag is written at once, and the channel's events view is asked to
        ' redraw.
        CType(lstAutomation.Items(e.Index), ListBoxItem).Tag.Visible = (e.NewValue = CheckState.Checked)
        Project.RaiseEvent_UpdateEventsView(Me, ChannelID)
    End Sub

    Private Sub lstAutomation_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstAutomation.SelectedIndexChanged
        btnRemove.Enabled = lstAutomation.SelectedItem IsNot Nothing
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If cmbAdd.SelectedItem Is Nothing Then Exit Sub
        Dim Itm As AutomationItem = CType(cmbAdd.SelectedItem, AutomationItem)

        ' The undo copy is taken before the edit so that it holds the lanes as they were. It is
        ' registered only after the edit has been made.
        Dim Undo As UndoClass = pvCreateUndo("add automation")
        Project.Edit.Automation.AddAutomationToChannel(ChannelID, Itm.AutomationType, Itm.DestinationID, 0)
        Project.Undo.AddUndo(Undo)

        ' Rebuilding the lists moves the new lane from the combo into the checked list.
        UpdateView()
        Project.RaiseEvent_UpdateEventsView(Me, ChannelID)
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If lstAutomation.SelectedItem Is Nothing Then Exit Sub
        Dim Auto As AudioEngine.AutomationClass = CType(lstAutomation.SelectedItem, ListBoxItem).Tag

        Dim Undo As UndoClass = pvCreateUndo("remove automation")
        Project.Edit.Automation.RemoveAutomationFromChannel(ChannelID, Auto)
        Project.Undo.AddUndo(Undo)

        UpdateView()
        ' UpdateView clears the list, so nothing stays selected and Remove is disabled to match.
        btnRemove.Enabled = False
        Project.RaiseEvent_UpdateEventsView(Me, ChannelID)
    End Sub

    ''' <summary>
    ''' The undo step holds a copy of all the channel's lanes, taken before the change.
    ''' </summary>
    Private Function pvCreateUndo(ByVal Title As String) As UndoClass
        Dim Undo As New UndoClass
        Undo.ChannelID = ChannelID
        ' The same undo type is set on both the step and its state.
        Undo.UndoType = UndoState.UndoStateTypeENUM.Automation
        Undo.Title = Title
        Dim State As New UndoState.AutomationListCopy
        State.UndoType = UndoState.UndoStateTypeENUM.Automation
        State.SaveState(Project, ChannelID)
        Undo.States.Add(State)
        Return Undo
    End Function

    ''' <summary>
    ''' Closing raises FormClosed, which takes this window out of LoadedForms.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
