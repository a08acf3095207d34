' Asks for a preset name. On load it requires PresetsPath, lists the base names of *.preset files
' at that folder's top level, and prefills the text box with PresetName. Picking a list entry
' copies it into the text box; OK returns the text through PresetName, and Cancel returns
' DialogResult.Cancel.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Windows.Forms

Public Class frmVSTSaveDialog

    Public PresetsPath As String
    Public PresetName As String

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
      Handles Button1.Click

        Dim sTemp As String

        sTemp = Trim(Util.FixFileName(TextBox1.Text))

        ' Only the trimmed, FixFileName-processed text is checked for emptiness, but PresetName
        ' receives the raw text. Setting DialogResult to None keeps the dialog open.
        If sTemp = "" Then
            MsgBox("Preset name is empty")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        Else
            PresetName = TextBox1.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub frmVSTSaveDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
      Handles MyBase.Load

        ' A missing PresetsPath throws, while a missing folder or a failed listing just leaves the
        ' list empty.
        If PresetsPath = "" Then
            Throw New Exception("PresetsPath is empty")
        End If

        If Directory.Exists(PresetsPath) = True Then

            'Load file names of presets
            Dim FilePaths As System.Collections.ObjectModel.ReadOnlyCollection(Of String)

            Try
                FilePaths = My.Computer.FileSystem.GetFiles(PresetsPath, _
                            FileIO.SearchOption.SearchTopLevelOnly, "*.preset")
            Catch ex As Exception
                FilePaths = Nothing
            End Try

            If FilePaths Is Nothing = False Then
                If FilePaths.Count > 0 Then
                    For Each p As String In FilePaths
                        Me.ListBox1.Items.Add(Path.GetFileNameWithoutExtension(p))
                    Next
                End If
            End If

        End If

        TextBox1.Text = PresetName
        ' Selecting the prefilled name lets typing replace it.
        TextBox1.SelectionLength = TextBox1.Text.Length

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
      Handles Button2.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
         Handles ListBox1.SelectedIndexChanged

        ' Clearing the selection leaves SelectedItem as Nothing.
        If ListBox1.SelectedItem Is Nothing Then
            Exit Sub
        Else
            TextBox1.Text = ListBox1.SelectedItem.ToString
        End If

    End Sub

End Class
