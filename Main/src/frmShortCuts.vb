''' <summary>
''' Lists the keyboard shortcuts of the main menu and of the track editor (frmTrackEditor_KeyDown).
''' </summary>
Public Class frmShortCuts

    Private Sub frmShortCuts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form is opened through its default instance; clearing first keeps the list from
        ' doubling if Load runs again.
        ListView1.Items.Clear()
        AddShortCut("Space", "Play / Stop")
        AddShortCut("R", "Record")
        AddShortCut("Enter", "Rewind")
        AddShortCut("Delete", "Delete selected events")
        AddShortCut("S", "Split selected events")
        AddShortCut("Esc", "Cancel selection box / Select none")
        AddShortCut("Ctrl+A", "Select all")
        AddShortCut("Ctrl+F", "Select from... to...")
        AddShortCut("Ctrl+X", "Cut")
        AddShortCut("Ctrl+C", "Copy")
        AddShortCut("Ctrl+V", "Paste")
        AddShortCut("Ctrl+Z", "Undo")
        AddShortCut("Ctrl+Y", "Redo")
        AddShortCut("Ctrl+N", "New project")
        AddShortCut("Ctrl+O", "Open project")
        AddShortCut("Ctrl+S", "Save project")
        AddShortCut("F1", "Help")
        AddShortCut("Shift+Click", "Add a channel to the selection (channel title)")
        AddShortCut("Ctrl+Click", "Select / deselect a channel (channel title)")
    End Sub

    Private Sub AddShortCut(ByVal Keys As String, ByVal Action As String)
        ListView1.Items.Add(New ListViewItem(New String() {Keys, Action}))
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.Close()
    End Sub

End Class
