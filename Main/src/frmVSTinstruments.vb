''' <summary>
''' Lists the project's VST instruments by display name and path. SetProject attaches to the
''' project's instrument collection and fills the list, and each list-changed event from that
''' collection clears and refills it; the list stays empty without a project or collection.
''' </summary>
Public Class frmVSTinstruments
    Public Project As ProjectClass

    Private WithEvents VSTi As VstInstruments

    Public Sub SetProject(ByVal Project As ProjectClass)
        VSTi = Project.VSTi
        Me.Project = Project
        UpdateView()
    End Sub


    Private Sub UpdateView()
        ListView1.Items.Clear()
        If Project Is Nothing Then Exit Sub
        If VSTi Is Nothing Then Exit Sub
        For Each i As VstInstruments.VstInstrument In VSTi.VSTInstrumentList
            Dim li As ListViewItem = ListView1.Items.Add(i.DisplayName)
            li.SubItems.Add(i.VSTPath)
        Next
    End Sub

    Private Sub VSTi_VSTi_List_Changed() Handles VSTi.VSTi_List_Changed
        UpdateView()
    End Sub
End Class
