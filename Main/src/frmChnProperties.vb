''' <summary>
''' Properties OF a channel: Color, name, Device, ...
''' </summary>
Public Class frmChnProperties

    ''' <summary>Channels states before modification</summary>
    Private UndoStates As New List(Of UndoState.ChannelPropertiesChange)

    ''' <summary>ORDER OF the CHANNELS in the list BEFORE the CHANGE</summary>
    Private OrderUndo As UndoState.ChannelOrder

    ''' <summary>Indicate that the order of the Channels Changed</summary>
    Private OrderChanged As Boolean

    ''' <summary>Copy OF the Order of the Channels in the list</summary>
    Private OrderListCopy As New List(Of Long)

    'Saves id of the selected channels ID
    Private SelectedIDs As New List(Of Long)

    ''' <summary>Reference to the main controll</summary>
    Public Project As ProjectClass

    ''' <summary>ID of the Channel to Be modified</summary>
    Public ChannelID As Long

    ''' <summary>Item IN the Items of The List Box</summary>
    Private Class ListBoxItem
        ''' <summary>
        ''' The channel shown by this entry; ToString supplies its title as the item's text, while
        ''' the visible row is painted by ListBox1_DrawItem.
        ''' </summary>
        Public iChn As iChannelCommonProperties
        Public Overrides Function ToString() As String
            Return iChn.Title
        End Function
        Public Sub New(ByVal wChn As iChannelCommonProperties)
            Me.iChn = wChn
        End Sub
    End Class

#Region "Form"


    'OK
    '===================================
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' One undo record bundles every channel snapshot and the order snapshot, so a single undo
        ' reverts the whole dialog session.
        Dim wUndo As New UndoClass("change channel properties", 0, UndoState.UndoStateTypeENUM.MultipleChannels, 0)

        'Add states to UNDO
        '--------------------------------------------------
        '1. Add STATES changes
        For Each SingleState As UndoState.ChannelPropertiesChange In UndoStates
            ' Each state holds a channel's properties as they were before its first edit in this
            ' session, because AddUndo snapshots each channel once.
            wUndo.States.Add(SingleState)
        Next

        '2. Add Channel order change
        wUndo.States.Add(OrderUndo)

        ' The undo record is registered only here, on OK; the edits themselves were already
        ' applied live to the project as the user made them.
        Project.Undo.AddUndo(wUndo)

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    'Cancel
    '===================================
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Cancel undoes the live edits: the order goes back to the copy taken in Shown, and each
        ' saved snapshot is restored. When nothing was changed, both steps and the view refresh
        ' are skipped.
        If OrderChanged = True OrElse UndoStates.Count > 0 Then
            'restore previous state
            Project.ChannelsOrder = OrderListCopy
            For Each ItemState As UndoState.ChannelPropertiesChange In UndoStates
                ItemState.RestoreState(Project, -1)
            Next
            Project.RaiseEvent_UpdateTracksView(Me)
            Project.RaiseEvent_UpdateEventsView(Me, -1)
        End If

        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    'Form load
    '===================================
    Private Sub frmChnProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The visibility box is hidden, but its handler stays wired and still runs when code sets
        ' Checked.
        CheckBox1.Visible = False
    End Sub

    'Form Shown
    '================================
    Private Sub frmChnProperties_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        'Save Order of Channels
        '------------------------------------------
        OrderListCopy.AddRange(Project.ChannelsOrder)

        ' The order snapshot is taken when the form is shown, before any move, so on OK it holds
        ' the order from before the dialog.
        Dim wUndo As New UndoState.ChannelOrder
        wUndo.SaveState(Project, 0)
        OrderUndo = wUndo

        UpdateOrderView()

        ' Selecting the item raises SelectedIndexChanged, which loads that channel's title, color
        ' and visibility into the edit boxes; an ID missing from the order leaves the selection
        ' empty.
        If OrderListCopy.Contains(ChannelID) Then
            ListBox1.SelectedItem = utilGetListboxItem_byID(ChannelID)
        End If
    End Sub
    ''' <summary>
    ''' Linear search over the list items by channel ID; returns Nothing when no item matches.
    ''' </summary>
    Private Function utilGetListboxItem_byID(ByVal ID As Long) As ListBoxItem
        For Each oListBoxItem As ListBoxItem In ListBox1.Items
            If oListBoxItem.iChn.iID = ID Then Return oListBoxItem
        Next
        Return Nothing
    End Function

#End Region

#Region "Order"

    ''' <summary>Update ListBox of Orders</summary>
    Private Sub UpdateOrderView()
        ' Rebuilt from Project.ChannelsOrder so that each list index equals the same index in the
        ' order list, which the move handlers depend on.
        ListBox1.Items.Clear()
        For Each ChannelID As Long In Project.ChannelsOrder
            ListBox1.Items.Add(New ListBoxItem(Project.Channel(ChannelID)))
        Next
    End Sub

#End Region

#Region "ListBox"

    'Change channel color
    '========================================
    Private Sub util_SetChannelColor(ByVal wColor As Color)
        Dim Chn As Object
        Chn = Project.Channel(ChannelID)
        ' The color is stored as an ARGB integer on the channel that ChannelID currently refers
        ' to.
        CType(Chn, iChannelCommonProperties).EventsColorRGB = wColor.ToArgb
    End Sub
    'Change Color
    '=======================================
    Private Sub btnChangeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeColor.Click
        Dim dlg As New ColorDialog
        dlg.AllowFullOpen = True
        dlg.ShowHelp = False
        dlg.Color = Panel1.BackColor

        ' Update the channel color if the user clicks OK 
        If (dlg.ShowDialog() = DialogResult.OK) Then
            ' The snapshot is taken before the color changes, so it holds the old color; later
            ' changes to the same channel add no new snapshot.
            AddUndo(ChannelID)
            Panel1.BackColor = dlg.Color
            util_SetChannelColor(dlg.Color)
            Project.RaiseEvent_UpdateTracksView(Me)
            Project.RaiseEvent_UpdateEventsView(Me, -1)
            ' Invalidate repaints the color swatch in the list row.
            ListBox1.Invalidate()
        End If
    End Sub

    ''' <summary>Saves the currently selected items</summary>
    Private Sub SaveSelectedItems()
        SelectedIDs.Clear()
        For Each oListItem As ListBoxItem In ListBox1.SelectedItems
            SelectedIDs.Add(oListItem.iChn.iID)
        Next
    End Sub
    'Move Up
    '==============================
    Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        ' Setting the flag makes Cancel restore the saved order.
        OrderChanged = True
        SaveSelectedItems()

        Dim wOrder As New List(Of Long)
        ' Walks top to bottom, copying each ID; a selected entry swaps with the one above unless
        ' that one is also selected. Example: [A,B,C] with B and C selected gives [B,A] at I=1,
        ' then C swaps with A to give [B,C,A], so the block moves up together, and a selected
        ' block already at the top stays put.
        For I As Integer = 0 To ListBox1.Items.Count - 1
            wOrder.Add(Project.ChannelsOrder(I))
            If ListBox1.SelectedIndices.Contains(I) AndAlso I > 0 AndAlso Not SelectedIDs.Contains(wOrder(I - 1)) Then
                'can be moved forward
                Dim wMem As Long = wOrder(I)
                wOrder(I) = wOrder(I - 1)
                wOrder(I - 1) = wMem
            End If
        Next

        ' The new list replaces the project order; the copy taken in Shown is a separate list, so
        ' it keeps the old order.
        Project.ChannelsOrder = wOrder

        UpdateOrderView()
        ' UpdateOrderView clears the items and with them the selection, so selection is reapplied
        ' by ID at the entries' new positions.
        RestoreSelectedItems()
        Project.RaiseEvent_UpdateTracksView(Me)
        Project.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub
    ''' <summary>Restores the Previous Selection OF items</summary>
    Private Sub RestoreSelectedItems()
        For I As Integer = 0 To ListBox1.Items.Count - 1
            Dim item As ListBoxItem = ListBox1.Items(I)
            If SelectedIDs.Contains(item.iChn.iID) Then
                ListBox1.SetSelected(I, True)
            End If
        Next
    End Sub
    'Move Down
    '========================================
    Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        OrderChanged = True
        SaveSelectedItems()

        Dim wOrder As New List(Of Long)
        wOrder.AddRange(Project.ChannelsOrder)
        ' Runs bottom-up from the second-to-last entry, since the last cannot move down. Example:
        ' [A,B,C] with A and B selected: I=1 swaps B and C to give [A,C,B], then I=0 swaps A and C
        ' to give [C,A,B].
        For I As Integer = ListBox1.Items.Count - 2 To 0 Step -1
            If ListBox1.SelectedIndices.Contains(I) AndAlso Not SelectedIDs.Contains(wOrder(I + 1)) Then
                Dim wmem As Long = wOrder(I)
                wOrder(I) = wOrder(I + 1)
                wOrder(I + 1) = wmem
            End If
        Next

        Project.ChannelsOrder = wOrder
        UpdateOrderView()
        RestoreSelectedItems()
        Project.RaiseEvent_UpdateTracksView(Me)
        Project.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

#Region "Visible"

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' UpdateChannelView also sets Checked, so this runs when a newly selected channel's
        ' visibility differs from the box's state, taking a snapshot of that channel as well.
        AddUndo(ChannelID)
        Dim Chn As Object
        Chn = Project.Channel(ChannelID)
        CType(Chn, iChannelCommonProperties).Visible = CheckBox1.Checked
        Project.RaiseEvent_UpdateTracksView(Me)
        Project.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

#End Region

    'Draw Item
    '===========================
    Private Sub ListBox1_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ListBox1.DrawItem
        ' The background is drawn first, so a selected row keeps its highlight under the text and
        ' swatch.
        e.DrawBackground()

        Dim wChn As iChannelCommonProperties = CType(ListBox1.Items(e.Index), ListBoxItem).iChn
        If wChn.Visible = True Then
            ' Titles start at x=24, leaving room for the swatch; hidden channels are drawn in
            ' gray.
            e.Graphics.DrawString(wChn.Title, Me.Font, Brushes.Black, 24, e.Bounds.Top)
        Else
            e.Graphics.DrawString(wChn.Title, Me.Font, Brushes.Gray, 24, e.Bounds.Top)
        End If
        ' ORing with &HFF000000 forces the alpha byte to 255, so the swatch is opaque whatever
        ' alpha the stored value holds.
        Using wBrush As New SolidBrush(Color.FromArgb(wChn.EventsColorRGB Or &HFF000000))
            e.Graphics.FillRectangle(wBrush, New Rectangle(2, e.Bounds.Top + 1, 16, e.Bounds.Height - 2))
        End Using
        wChn = Nothing
    End Sub
    'Selected Index Changed
    '===============================
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ' SelectedItem is Nothing when the selection is cleared, as during UpdateOrderView; the
        ' boxes then keep showing the last channel.
        If ListBox1.SelectedItem IsNot Nothing Then
            ' The ChannelID field follows the selection, and the color, title and visibility
            ' editors all act on it.
            ChannelID = CType(ListBox1.SelectedItem, ListBoxItem).iChn.iID
            UpdateChannelView(ChannelID)
        End If
    End Sub


#End Region

#Region "Properties boxes"

    'Update Channel View
    '===========================================
    Private Sub UpdateChannelView(ByVal ChannelID As Long)
        'Default
        '---------------------------------
        Dim wColor As Color
        Dim wTitle As String

        With CType(Project.Channel(ChannelID), iChannelCommonProperties)
            wTitle = .Title
            ' The same alpha forcing as in ListBox1_DrawItem, so the panel matches the list
            ' swatch.
            wColor = Color.FromArgb(.EventsColorRGB Or &HFF000000)
            Me.CheckBox1.Checked = .Visible
        End With

        Me.TextBox1.Text = wTitle

        Me.Panel1.BackColor = wColor

    End Sub

#Region "Title"

    'Title
    '===============================
    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp
        ' KeyUp fires on every key release, arrows included; AddUndo keeps only the first
        ' snapshot, and the title is copied to the channel live.
        Dim wChannel As iChannelCommonProperties
        wChannel = Project.Channel(ChannelID)
        If wChannel IsNot Nothing Then
            AddUndo(ChannelID)
            wChannel.Title = Me.TextBox1.Text
            Project.RaiseEvent_RedrawTrackController(Me, wChannel.iID)
            ' Invalidate redraws the list so the row shows the new title.
            ListBox1.Invalidate()
        End If
    End Sub


#End Region

#End Region

#Region "UNDO"
    'Add UNDo
    '======================================
    Private Sub AddUndo(ByVal wChannelID As Long)
        ' At most one snapshot per channel is kept, and it is the oldest, so Cancel or a later
        ' undo returns to the values from before the dialog.
        For Each oChannelProperty As UndoState.ChannelPropertiesChange In UndoStates
            'Channel ALREADY IN list of states to RESTOE
            If oChannelProperty.ChannelID = wChannelID Then Exit Sub
        Next

        'New State to be saved
        '----------------------------------------
        Dim wState As New UndoState.ChannelPropertiesChange
        wState.SaveState(Project, wChannelID)
        UndoStates.Add(wState)
    End Sub


#End Region

End Class
