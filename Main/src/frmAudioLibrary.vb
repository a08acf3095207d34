''' <summary>
''' The music library window: the library's folders on the left, their files with the tags read
''' at scan time on the right. Folders not scanned yet are scanned when it opens. OK returns the
''' chosen file in SelectedFile. The column layout is kept in ColumnsWidthSettings, which
''' GlobalSettings loads and saves.
''' </summary>
Public Class frmAudioLibrary

    ''' <summary>
    ''' One "Index;DisplayIndex;Width" entry per column, the format of
    ''' util_ListViewColumn_ReaderWriter.
    ''' </summary>
    Public Shared ColumnsWidthSettings As New List(Of String)

    Public WithEvents pvAudioLibrary As MusicLibraryClass

    Private ColumnSorter As New ListViewColumnSorter
    Private CurrentFolder As String
    Private ScanFilesCount As Integer

    ''' <summary>
    ''' Path of the selected file, or "" when none is selected.
    ''' </summary>
    Public ReadOnly Property SelectedFile() As String
        Get
            If ListView1.SelectedItems.Count = 0 Then Return ""
            Return CStr(ListView1.SelectedItems(0).Tag)
        End Get
    End Property

    ''' <summary>
    ''' Lists the library files inside FolderPath and its subfolders, or every file when FolderPath
    ''' is Nothing or empty.
    ''' </summary>
    Public Sub UpdateFileListView(ByVal FolderPath As String)
        CurrentFolder = FolderPath
        If pvAudioLibrary Is Nothing Then Exit Sub

        ListView1.BeginUpdate()
        ListView1.Items.Clear()
        For Each LFile As MusicLibraryFileHolder In pvAudioLibrary.AudioFilesList
            If FolderPath <> "" AndAlso Not pvIsInFolder(LFile.FilePath, FolderPath) Then Continue For

            Dim Title As String = LFile.Title
            If Title = "" Then Title = IO.Path.GetFileNameWithoutExtension(LFile.FilePath)
            Dim Itm As New ListViewItem(Title)
            Itm.SubItems.Add(LFile.Artist)
            Itm.SubItems.Add(LFile.Album)
            Itm.SubItems.Add(LFile.Genre)
            Itm.SubItems.Add(LFile.Year)
            Itm.SubItems.Add(LFile.FilePath)
            Itm.Tag = LFile.FilePath
            ListView1.Items.Add(Itm)
        Next
        ListView1.EndUpdate()
        OK_Button.Enabled = False
    End Sub

    Private Function pvIsInFolder(ByVal FilePath As String, ByVal FolderPath As String) As Boolean
        Dim Folder As String = LCase(FolderPath.TrimEnd("\"c, "/"c))
        Dim wPath As String = LCase(FilePath)
        Return wPath.StartsWith(Folder & "\") OrElse wPath.StartsWith(Folder & "/")
    End Function

    Private Sub frmAudioLibrary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Tag keeps the caption that the scan progress temporarily replaces.
        If Me.Tag Is Nothing Then Me.Tag = Me.Text

        TreeView1.Nodes.Clear()
        Dim Root As TreeNode = TreeView1.Nodes.Add("All files")
        If pvAudioLibrary IsNot Nothing Then
            For Each Dir As String In pvAudioLibrary.ScanDirs
                Root.Nodes.Add(Dir).Tag = Dir
            Next
        End If
        Root.Expand()

        ListView1.ListViewItemSorter = ColumnSorter
        pvLoadColumns()
    End Sub

    Private Sub frmAudioLibrary_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If pvAudioLibrary Is Nothing OrElse pvAudioLibrary.ScanCompleted Then Exit Sub

        ' The scan runs on this thread and lets the window repaint every few files.
        pvAudioLibrary.EndScanThread = False
        pvAudioLibrary.ScanNewFiles(True)
        If Not Me.IsDisposed Then UpdateFileListView(CurrentFolder)
    End Sub

    Private Sub pvAudioLibrary_StartNewFilesScan(ByVal FilesCount As Integer) Handles pvAudioLibrary.StartNewFilesScan
        ScanFilesCount = FilesCount
        Me.Text = CStr(Me.Tag) & " - scanning..."
    End Sub

    Private Sub pvAudioLibrary_UpdateFilesScan(ByVal CurFileCount As Integer) Handles pvAudioLibrary.UpdateFilesScan
        Me.Text = CStr(Me.Tag) & " - scanning " & CurFileCount & "/" & ScanFilesCount
    End Sub

    Private Sub pvAudioLibrary_EndFilesScan() Handles pvAudioLibrary.EndFilesScan
        Me.Text = CStr(Me.Tag)
    End Sub

    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        UpdateFileListView(TryCast(e.Node.Tag, String))
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        OK_Button.Enabled = ListView1.SelectedItems.Count > 0
    End Sub

    Private Sub ListView1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick
        ' A second click on the same column reverses the order.
        If e.Column = ColumnSorter.SortColumn AndAlso ColumnSorter.Order = SortOrder.Ascending Then
            ColumnSorter.Order = SortOrder.Descending
        Else
            ColumnSorter.SortColumn = e.Column
            ColumnSorter.Order = SortOrder.Ascending
        End If
        ListView1.Sort()
    End Sub

    Private Sub ListView1_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.ItemActivate
        OK_Button_Click(Nothing, Nothing)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If SelectedFile = "" Then Exit Sub
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmAudioLibrary_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stops a scan that is still running.
        If pvAudioLibrary IsNot Nothing Then pvAudioLibrary.EndScanThread = True
        pvSaveColumns()
    End Sub

    ''' <summary>
    ''' Hands the saved entries to util_ListViewColumn_ReaderWriter as one "Columns" element.
    ''' </summary>
    Private Sub pvLoadColumns()
        If ColumnsWidthSettings.Count = 0 Then Exit Sub

        Dim wXml As New System.Text.StringBuilder("<Columns>")
        For Each Entry As String In ColumnsWidthSettings
            wXml.Append("<Column>" & Entry & "</Column>")
        Next
        wXml.Append("</Columns>")

        Dim ReaderWriter As New util_ListViewColumn_ReaderWriter
        ReaderWriter.wList = ListView1
        Dim XmlObj As New System.Xml.XmlTextReader(New IO.StringReader(wXml.ToString))
        Try
            ReaderWriter.LoadFromFile(XmlObj, "Columns")
        Catch ex As Exception
            ' Entries for columns this window does not have are ignored.
        End Try
        XmlObj.Close()
    End Sub

    Private Sub pvSaveColumns()
        Dim wText As New IO.StringWriter
        Dim XmlObj As New System.Xml.XmlTextWriter(wText)
        Dim ReaderWriter As New util_ListViewColumn_ReaderWriter
        ReaderWriter.wList = ListView1

        XmlObj.WriteStartElement("Columns")
        ReaderWriter.SaveToFile(XmlObj)
        XmlObj.WriteEndElement()
        XmlObj.Close()

        ColumnsWidthSettings.Clear()
        For Each Column As XElement In XElement.Parse(wText.ToString).Elements("Column")
            ColumnsWidthSettings.Add(Column.Value)
        Next
    End Sub

End Class
