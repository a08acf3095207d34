' Dumps arrays of Single samples as raw bytes into one debug file per caller, keyed by the
' caller's hash code. Write looks the caller up in the shared list and opens a file on first use,
' then appends each block. Close ends one caller's stream and CloseAllFiles ends every stream.
' Every access to the list happens under a lock on that list.
Imports System.IO

Public Class DbgRawAudioDataWriter
    Private Class File
        Public FilePath As String
        Public ObjHashCode As Integer
        Public fileStream As System.IO.FileStream

    End Class

    Public Shared OutputPath As String = "D:\temp2"
    Private Shared FileList As New List(Of File)

    ''' <summary>
    ''' Linear search; two callers with equal hash codes share one entry and one file.
    ''' </summary>
    Private Shared Function GetFile(ByVal HashCode As Integer) As File
        For Each A In FileList
            If A.ObjHashCode = HashCode Then Return A
        Next

        Return Nothing
    End Function

    Private Shared Function OpenFile(ByVal HashCode As Integer) As File
        Dim A As New File

        A.ObjHashCode = HashCode
        ' The name uses only the minute of the hour plus the hash code, and FileMode.Create
        ' replaces any existing file with that name.
        A.FilePath = OutputPath & "\dbg-" & DateTime.Now.TimeOfDay.Minutes & "-" & HashCode & ".raw"
        A.fileStream = New FileStream(A.FilePath, FileMode.Create)
        FileList.Add(A)

        Return A
    End Function

    Public Shared Sub Write(ByVal Caller As Object, ByVal Data() As Single)
        Dim FileInfo As File

        SyncLock FileList
            FileInfo = GetFile(Caller.GetHashCode)
            If FileInfo Is Nothing Then FileInfo = OpenFile(Caller.GetHashCode)

            ' B is declared with BCount + 1 elements, since VB array bounds are inclusive, but
            ' only BCount bytes are copied and written.
            Dim BCount As Integer = Data.Count * AE.FloatSize
            Dim B(Data.Count * AE.FloatSize) As Byte
            Buffer.BlockCopy(Data, 0, B, 0, BCount)
            FileInfo.fileStream.Write(B, 0, BCount)
        End SyncLock

    End Sub

    Public Shared Sub Close(ByVal Caller As Object)
        SyncLock FileList
            Dim FileInfo As File = GetFile(Caller.GetHashCode)

            If FileInfo IsNot Nothing Then
                FileInfo.fileStream.Close()
                FileList.Remove(FileInfo)
            End If
        End SyncLock
    End Sub

    Public Shared Sub CloseAllFiles()
        SyncLock FileList
            For Each A In FileList
                A.fileStream.Close()
            Next

            FileList.Clear()
        End SyncLock
    End Sub

End Class
