' Derives the project's folder layout from one root folder. SetMainPath checks or creates the
' root, then sets and creates the undo and audio subfolders. The other paths are composed from
' MainPath each time they are read, and none of them creates its folder except GetTempPath.
Option Strict On
Option Explicit On

Imports AudioEngine

Public Class Project_Paths

    Public MainPath As String
    Public UndoPath As String
    Public AudioPath As String

    Public ReadOnly Property FXDataPath() As String
        Get
            Return Me.MainPath & "\FxData"
        End Get
    End Property

    Public ReadOnly Property SnapshotCachePath() As String
        Get
            Return MainPath & "\Snapshot Cache"
        End Get
    End Property


    Public ReadOnly Property VideoSnapshotsPath() As String
        Get
            Return MainPath & "\Video Snaps"
        End Get
    End Property


    ''' <summary>
    ''' Creates Temp on demand and returns an empty string if that fails, so callers must check the
    ''' result before using it.
    ''' </summary>
    Public Function GetTempPath() As String
        Dim c As String = MainPath & "\Temp"
        If System.IO.Directory.Exists(c) = False Then
            Try
                System.IO.Directory.CreateDirectory(c)
            Catch ex As Exception
                Return ""
            End Try
        End If
        Return c
    End Function

    Public Const AudioPathAppend As String = "Audio"


    ''' <summary>
    ''' Returns False after showing a message box if the folder is missing and CreateFolder is
    ''' False, or if creating it throws.
    ''' </summary>
    Public Function SetMainPath(ByVal newPath As String, ByVal CreateFolder As Boolean) As Boolean
        If System.IO.Directory.Exists(newPath) = False Then
            If CreateFolder = True Then
                Try
                    System.IO.Directory.CreateDirectory(newPath)
                Catch ex As Exception
                    MsgBox("Error creating project folder" & vbCrLf & newPath & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Error")
                    Return False
                End Try
            Else
                MsgBox(newPath & " doesn't exist", MsgBoxStyle.Critical, "Error")
                Return False
            End If
        End If

        ' MainPath is assigned before the subfolders are created, so a False return from either
        ' later step still leaves MainPath, and possibly UndoPath, pointing at newPath.
        Me.MainPath = newPath

        Me.UndoPath = newPath & "\undo"
        If utilCreateFolder(Me.UndoPath, True) = False Then Return False

        Me.AudioPath = newPath & "\" & AudioPathAppend
        If utilCreateFolder(Me.AudioPath, True) = False Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Any exception becomes a False result after a message box that shows the path and the error
    ''' text.
    ''' </summary>
    Private Function utilCreateFolder(ByVal path As String, ByVal ShowError As Boolean) As Boolean
        Try
            If System.IO.Directory.Exists(path) = False Then
                System.IO.Directory.CreateDirectory(path)
            End If
            Return True
        Catch ex As Exception
            MsgBox("Error creating folder" & vbCrLf & path & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Easy audio mixer")
            Return False
        End Try
    End Function


End Class
