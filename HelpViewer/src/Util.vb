' Provides shared helpers that expand braced folder tokens in a path string into real folder
' paths, and clamp an integer into a range.
Imports System.Windows.Forms
Public Class Util
    Public Shared Function GetAbsolutePath(ByVal RelativePath As String, ByVal WarnAbsolutePath As Boolean) As String
        Dim ret As String = RelativePath
       
        ' Matching ignores case, so "{appexe}" is replaced too; any token not in this list stays
        ' in the text unchanged.
        ret = Replace(ret, "{AppEXE}", My.Application.Info.DirectoryPath, , , CompareMethod.Text)
        ret = Replace(ret, "{MyDocuments}", Environment.GetFolderPath(Environment.SpecialFolder.Personal), , , CompareMethod.Text)
        ret = Replace(ret, "{ApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), , , CompareMethod.Text)
        ret = Replace(ret, "{CommonApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), , , CompareMethod.Text)
        ret = Replace(ret, "{LocalApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), , , CompareMethod.Text)
        Return ret
    End Function
    ''' <summary>
    ''' For example, FixBound(12, 0, 10) gives 10 and FixBound(-3, 0, 10) gives 0.
    ''' </summary>
    Public Shared Function FixBound(ByVal value As Integer, ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
        If value < minValue Then Return minValue
        If value > maxValue Then Return maxValue
        Return value
    End Function
End Class
