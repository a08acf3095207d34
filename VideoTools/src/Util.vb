' Shared helpers: path-token expansion, swapping and clamping values, saving and loading whole
' objects as XML files, and building a GDI+ bitmap from a raw RGB24 buffer. The two XML methods
' work as a pair: each picks its serializer from the object's runtime type and reports failure by
' returning False instead of throwing.
Imports System.Xml
Imports System.Xml.Serialization

Public Class Util

    ''' <summary>
    ''' Replaces each known folder token, matching case-insensitively, so "{AppExe}\WM Profiles"
    ''' becomes the program folder plus "\WM Profiles". If no token was replaced and
    ''' WarnAbsolutePath is True, it throws.
    ''' </summary>
    Public Shared Function GetAbsolutePath(ByVal RelativePath As String, ByVal WarnAbsolutePath As Boolean) As String
        Dim path2 As String = RelativePath
        path2 = Replace(path2, "{AppEXE}", My.Application.Info.DirectoryPath, , , CompareMethod.Text)
        path2 = Replace(path2, "{MyDocuments}", Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), , , CompareMethod.Text)
        path2 = Replace(path2, "{ApplicationData}", Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), , , CompareMethod.Text)
        path2 = Replace(path2, "{CommonApplicationData}", Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), , , CompareMethod.Text)
        path2 = Replace(path2, "{LocalApplicationData}", Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), , , CompareMethod.Text)
        If RelativePath = path2 And WarnAbsolutePath Then Throw New Exception("Absolute path passed: " & RelativePath)
        GetAbsolutePath = path2
    End Function

    Public Shared Sub Swap(ByRef int1 As Integer, ByRef int2 As Integer)
        Dim tmp As Integer = int1
        int1 = int2
        int2 = tmp
    End Sub

    Public Shared Sub Swap(ByRef int1 As Double, ByRef int2 As Double)
        Dim tmp As Double = int1
        int1 = int2
        int2 = tmp
    End Sub

    ''' <summary>
    ''' Clamps to the range: FixBound(12, 0, 10) gives 10 and FixBound(-3, 0, 10) gives 0. The lower
    ''' bound is tested first.
    ''' </summary>
    Public Shared Function FixBound(ByVal value As Double, ByVal minValue As Double, ByVal maxValue As Double) As Double
        If value < minValue Then Return minValue
        If value > maxValue Then Return maxValue
        Return value
    End Function

    Public Shared Function FixBound(ByVal value As Integer, ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
        If value < minValue Then Return minValue
        If value > maxValue Then Return maxValue
        Return value
    End Function


    'XML SERIALIZATION METHODS

    Public Shared Function SerializeOBJ_ToFile(ByVal FilePath As String, ByVal Obj As Object) As Boolean
        ' Any exception from creating the file or serializing Obj yields False; the output is
        ' indented XML for Obj's runtime type.
        Try
            Dim xmlsettings As New XmlWriterSettings
            xmlsettings.Indent = True
            Using topWriter As XmlWriter = XmlWriter.Create(FilePath, xmlsettings)

            Dim ser As New XmlSerializer(Obj.GetType)
            ser.Serialize(topWriter, Obj)
            topWriter.Close()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Obj must already hold an instance, since its type selects the serializer. On success Obj is
    ''' replaced by the object read from the file. A missing file or any read error returns False
    ''' and leaves Obj as it was.
    ''' </summary>
    Public Shared Function DeSerializeOBJ_FromFile(ByVal FilePath As String, ByRef Obj As Object) As Boolean
        If System.IO.File.Exists(FilePath) Then
            Try
                Using topReader As XmlReader = XmlReader.Create(FilePath)
                Dim ser As New XmlSerializer(Obj.GetType)
                Obj = ser.Deserialize(topReader)
                topReader.Close()
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' A Bitmap copied from RGB24 rows at Scan0. libgdiplus reads a Format24bppRgb bitmap made over
    ''' a caller's Scan0 as 32 bits per pixel, so the rows are copied in through LockBits.
    ''' </summary>
    Public Shared Function BitmapFromRGB24(ByVal Width As Integer, ByVal Height As Integer, ByVal Stride As Integer, ByVal Scan0 As IntPtr) As Bitmap
        ' Source and bitmap strides can differ, so each row's Width * 3 bytes are copied
        ' separately, each pointer stepping by its own stride. For Width 10 that is 30 bytes per
        ' row, while GDI+ pads the bitmap stride to 32.
        Dim b As New Bitmap(Width, Height, Imaging.PixelFormat.Format24bppRgb)
        Dim data As Imaging.BitmapData = b.LockBits(New Rectangle(0, 0, Width, Height), Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format24bppRgb)
        Dim row(Width * 3 - 1) As Byte
        For y As Integer = 0 To Height - 1
            Runtime.InteropServices.Marshal.Copy(New IntPtr(Scan0.ToInt64 + CLng(y) * Stride), row, 0, row.Length)
            Runtime.InteropServices.Marshal.Copy(row, 0, New IntPtr(data.Scan0.ToInt64 + CLng(y) * data.Stride), row.Length)
        Next
        b.UnlockBits(data)
        Return b
    End Function

End Class
