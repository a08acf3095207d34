' Shared helpers for expanding folder placeholders in paths, finding unused file and folder names,
' parsing and printing times, reading mouse and modifier state, clamping numbers, mixing colors,
' cleaning file names and saving objects as XML. The key-state checks all go through
' GetAsyncKeyState, which reads the WinForms Control state at the moment of the call. The color
' helpers rely on FixBound to keep each channel within 0 to 255. GetFilesClass alone keeps state
' between calls, in its two lists.
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports System.Drawing


Public Class Util
    ''' <summary>Managed stand-in for the user32 call (no user32 under Mono): the high bit while the key or button is down.</summary>
    Private Shared Function GetAsyncKeyState(ByVal vKey As Integer) As UShort
        ' Only the three codes below are recognised; any other code, or a recognised key that is
        ' up, falls through to 0.
        Select Case vKey
            Case VK_LBUTTON : If (Control.MouseButtons And MouseButtons.Left) = MouseButtons.Left Then Return &H8000US
            Case VK_SHIFT : If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then Return &H8000US
            Case VK_CONTROL : If (Control.ModifierKeys And Keys.Control) = Keys.Control Then Return &H8000US
        End Select
        Return 0
    End Function
    Private Const VK_LBUTTON As Integer = 1
    Private Const VK_SHIFT As Integer = 16
    Private Const VK_CONTROL As Integer = 17

''' <summary>
''' Tokens are matched case-insensitively, so {appexe}\skins becomes the program's folder followed
''' by \skins.
''' </summary>
Public Shared Function GetAbsolutePath(ByVal RelativePath As String, ByVal WarnAbsolutePath As Boolean) As String
    Dim wResult As String

    wResult = RelativePath

    wResult = Replace(wResult, "{AppEXE}", My.Application.Info.DirectoryPath, , , CompareMethod.Text)
    wResult = Replace(wResult, "{MyDocuments}", Environment.GetFolderPath(Environment.SpecialFolder.Personal), , , CompareMethod.Text)
    wResult = Replace(wResult, "{ApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), , , CompareMethod.Text)

    wResult = Replace(wResult, "{CommonApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), , , CompareMethod.Text)
    wResult = Replace(wResult, "{LocalApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), , , CompareMethod.Text)

    ' The result equals the input only when no token was found, so with WarnAbsolutePath set a
    ' path without any token throws instead of being returned.
    If RelativePath = wResult And WarnAbsolutePath Then
        Throw New Exception("Absolute path passed: " & RelativePath)
    End If

    Return wResult
End Function
Public Shared Sub Swap(ByRef int1 As Integer, ByRef int2 As Integer)
    Dim wValue As Integer
    wValue = int1
    int1 = int2
    int2 = wValue
End Sub

Public Shared Sub Swap(ByRef int1 As Double, ByRef int2 As Double)
    Dim wValue As Double
    wValue = int1
    int1 = int2
    int2 = wValue
End Sub

Public Shared Function ValidAudioExtension(ByVal filename As String) As Boolean
    Dim wExtension As String

    ' GetExtension keeps the dot and LCase folds case, so SONG.MP3 gives .mp3 and passes.
    wExtension = LCase(IO.Path.GetExtension(filename))

    Select Case wExtension
        Case ".mp3", ".wav", ".ogg", ".m4a", ".flac", ".wma"
            Return True
    End Select

    Return False
End Function
''' <summary>
''' Returns Folder when it does not exist, else the first free name from Folder (1) to Folder
''' (10000), e.g. Music (2) when Music and Music (1) exist; if every one is taken it returns an
''' empty string.
''' </summary>
Public Shared Function GetAvailableDirName(ByVal Folder As String) As String
    If IO.Directory.Exists(Folder) = False Then Return Folder

    For n As Integer = 1 To 10000
        Dim wNewName As String
        wNewName = Folder & " (" & n & ")"
        If IO.Directory.Exists(wNewName) = False Then Return wNewName
    Next

    Return ""
End Function
''' <summary>
''' Walks the nodes depth-first with an explicit stack instead of recursion; children are pushed in
''' order and popped last-first, so siblings come out reversed: roots A and B, with A holding A1 and
''' A2, give B, A, A2, A1.
''' </summary>
Public Shared Function FlattenDepth(ByVal tree As TreeView) As List(Of TreeNode)
    Dim wResult As New List(Of TreeNode)()
    'Create stack
    Dim wStack As New Stack(Of TreeNode)()

    For Each n As TreeNode In tree.Nodes
        wStack.Push(n)
    Next

    Dim current As TreeNode

    While wStack.Count > 0
        current = wStack.Pop()
        'If the current node is not empty
        If current IsNot Nothing Then
            'Add the current node to the list
            wResult.Add(current)
            'If the current node has children
            If current.Nodes IsNot Nothing AndAlso current.Nodes.Count > 0 Then
                For Each n As TreeNode In current.Nodes
                    'push children into stack
                    wStack.Push(n)
                Next

            End If
        End If
    End While

    Return wResult
End Function


''' <summary>
''' Returns the path untouched when it is free, else tries name-1 to name-1000 in the same folder,
''' e.g. song.mp3 becomes song-1.mp3; after 1000 taken names it throws.
''' </summary>
Shared Function GetFreeFilePath(ByVal DesiredFilePath As String) As String
    If IO.File.Exists(DesiredFilePath) = False Then Return DesiredFilePath
    Dim wExtension As String
    Dim wDir As String
    Dim wFilename As String

    wFilename = IO.Path.GetFileNameWithoutExtension(DesiredFilePath)
    wDir = IO.Path.GetDirectoryName(DesiredFilePath)
    wExtension = IO.Path.GetExtension(DesiredFilePath)

    For n As Integer = 1 To 1000
        Dim wNewPath As String
        wNewPath = wDir & "\" & wFilename & "-" & n & wExtension
        If IO.File.Exists(wNewPath) = False Then Return wNewPath
    Next

    Throw New Exception("Could not get free file for " & vbCrLf & DesiredFilePath)

End Function
Public Shared Function TextToSecs(ByVal Text As String) As Double
    ' The number of colon-separated parts picks the form: two are minutes:seconds, three are
    ' hours:minutes:seconds, one is plain seconds, and more return -1.
    Dim wSplit As String() = Split(Text, ":")
    If wSplit.Count = 2 Then
        Dim wValue As Double
        'seconds and minutes
        wValue = CDbl(wSplit(0)) * 60
        ' Commas become dots because Val always reads a dot as the decimal separator, so 3,5 is
        ' read as 3.5.
        wValue += Val(Replace(wSplit(1), ",", "."))
        Return wValue

    ElseIf wSplit.Count = 3 Then
        Dim wValue As Double
        ' For example, 1:02:03,5 gives 3600 + 120 + 3.5 = 3723.5.
        wValue = CDbl(wSplit(0)) * 3600
        wValue += CDbl(wSplit(1)) * 60
        wValue += Val(Replace(wSplit(2), ",", "."))
        Return wValue
    ElseIf wSplit.Count = 1 Then
        Return Val(Replace(Text, ",", "."))
    End If

    Return -1

End Function
Public Shared Function GetMinutesSecsCaption(ByVal TimeSecs As Double, ByVal AlwaysShowHour As Boolean, ByVal HighPrecision As Boolean) As String
    Dim wCaption As String
    Dim wHour, wMinutes As Integer
    Dim wSecs As Double
    Dim wMillisecs As Double

    ' Integer division splits the whole seconds into hours and minutes, and wSecs keeps the rest
    ' with its fraction; e.g. 3725.4567 gives 1 hour, 2 minutes and 5.4567 seconds.
    wHour = CLng(Fix(TimeSecs)) \ 3600
    wMinutes = CLng(Fix(TimeSecs - wHour * 3600)) \ 60
    wSecs = TimeSecs - (wMinutes * 60 + wHour * 3600)

    wMillisecs = wSecs - Int(wSecs)

    ' Hours are unpadded and shown only when nonzero or requested, so 65 seconds gives 01:05.00,
    ' or 0:01:05.00 with AlwaysShowHour.
    If wHour > 0 Then
        wCaption = wHour & ":"
    ElseIf AlwaysShowHour = True Then
        wCaption = "0" & ":"
    Else
        wCaption = ""
    End If

    ' The fraction is capped at 0.999 or 0.99 so it never rounds up to print as 1.000; 3725.4567
    ' prints 1:02:05.457 here, or 1:02:05.46 otherwise.
    If HighPrecision Then
        wCaption &= Format(Int(wMinutes), "00") & Format(Int(wSecs), ":00") & Format(Math.Min(wMillisecs, 0.999), ".000")
    Else
        wCaption &= Format(Int(wMinutes), "00") & Format(Int(wSecs), ":00") & Format(Math.Min(wMillisecs, 0.99), ".00")
    End If

    'to avoid different regional settings
    wCaption = Replace(wCaption, ",", ".")

    Return wCaption

End Function

''' <summary>
''' Hands a file or an address to the desktop's opener. Mono's shell start opens none on Linux, so
''' there xdg-open opens it.
''' </summary>
Public Shared Sub ShellOpen(ByVal Target As String)
    If Environment.OSVersion.Platform = PlatformID.Unix Then
        ' Wrapping the target in double quotes lets a path containing spaces reach xdg-open as a
        ' single argument.
        System.Diagnostics.Process.Start("xdg-open", """" & Target & """")
    Else
        System.Diagnostics.Process.Start(Target)
    End If
End Sub

Public Shared Function IsLButtonPressed() As Boolean
    ' GetAsyncKeyState returns only &H8000 or 0, so the masked value is nonzero exactly when the
    ' button is down and VB converts it to True; the Shift and Ctrl checks below work the same
    ' way.
    If (GetAsyncKeyState(VK_LBUTTON) And &H8000) Then
        Return True
    Else
        Return False
    End If
End Function

Public Shared Function IsShiftKeyPressed() As Boolean
    If (GetAsyncKeyState(VK_SHIFT) And &H8000) Then
        Return True
    Else
        Return False
    End If
End Function

Public Shared Function IsCtrlKeyPressed() As Boolean
    If (GetAsyncKeyState(VK_CONTROL) And &H8000) Then
            Return True
    Else
        Return False
    End If
End Function

Public Shared Sub ConvertObj(ByVal src As MouseEventArgs, ByRef out As KeyEventArgs)
    Dim wKey As Keys

    If src.Button = MouseButtons.Left Then
        wKey = Keys.LButton
    Else
        wKey = Keys.RButton
    End If

    'create modifier (virtual key codes https://msdn.microsoft.com/en-us/library/windows/desktop/dd375731(v=vs.85).aspx)
    If Util.IsShiftKeyPressed Then
        wKey += Keys.Shift
    ElseIf Util.IsCtrlKeyPressed Then
        wKey += Keys.Control
    End If

    out = New KeyEventArgs(wKey)

End Sub


''' <summary>
''' The minimum is tested first, so when minValue exceeds maxValue a value below minValue returns
''' minValue.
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


''' <summary>
''' Blends each channel as color1 × Factor + color2 × (1 − Factor), with Factor clamped to 0..1 and
''' alpha forced to 255; e.g. red and blue at 0.25 give (64, 0, 191).
''' </summary>
Public Shared Function MergeColors(ByVal color1 As Color, ByVal color2 As Color, ByVal Factor As Double) As Color
    Dim wFactor1, wFactor2 As Double

    Factor = FixBound(Factor, 0, 1)

    wFactor1 = Factor
    wFactor2 = 1 - Factor

    Return Color.FromArgb(255, FixBound(CInt(color1.R * wFactor1 + color2.R * wFactor2), 0, 255), FixBound(CInt(color1.G * wFactor1 + color2.G * wFactor2), 0, 255), FixBound(CInt(color1.B * wFactor1 + color2.B * wFactor2), 0, 255))
End Function
''' <summary>
''' Adds the same amount to R, G and B through AddRGB, which clamps and keeps alpha; e.g. (250, 10,
''' 100) with 20 gives (255, 30, 120).
''' </summary>
Public Shared Function ColorBrightness(ByVal Color As Color, ByVal AddValue As Integer) As Color
    Return AddRGB(Color, AddValue, AddValue, AddValue)
End Function
Public Shared Function AddRGB(ByVal color As Color, ByVal addR As Integer, ByVal addG As Integer, ByVal addB As Integer) As Color
    Dim wR, wG, wB As Integer
    wR = FixBound(color.R + addR, 0, 255)
    wG = FixBound(color.G + addG, 0, 255)
    wB = FixBound(color.B + addB, 0, 255)

    Return Color.FromArgb(color.A, wR, wG, wB)

End Function

''' <summary>
''' Moves each channel toward the mean of R, G and B by Percentage, where 0 leaves the color and 1
''' makes it grey; e.g. (200, 100, 0) at 0.5 has mean 100 and gives (150, 100, 50).
''' </summary>
Public Shared Function ColorToGrey(ByVal color As Color, ByVal Percentage As Double) As Color
    Dim wR, wG, wB As Integer
    Dim wMean As Integer
    Dim wRDelta, wGDelta, wBDelta As Integer
    Dim wRGrey, wGGrey, wBGrey As Integer

    wR = color.R
    wG = color.G
    wB = color.B

    wMean = (wR + wG + wB) / 3

    wRDelta = wR - wMean
    wGDelta = wG - wMean
    wBDelta = wB - wMean

    wRGrey = FixBound(wR - wRDelta * Percentage, 0, 255)
    wGGrey = FixBound(wG - wGDelta * Percentage, 0, 255)
    wBGrey = FixBound(wB - wBDelta * Percentage, 0, 255)

    Return Color.FromArgb(color.A, wRGrey, wGGrey, wBGrey)
End Function
''' <summary>
''' Trims, then turns into a space each character whose Asc code lies outside 32 to 254 and each of
''' \ / : * ? &lt; &gt; | and the double quote, keeping the length; e.g. a:b?.mp3 becomes a b .mp3.
''' </summary>
Public Shared Function FixFileName(ByVal filename As String) As String
    Dim wFilename As String
    Dim wChar As String
    Dim wResult As String = ""

    wFilename = Trim(filename)

    For n As Integer = 1 To Len(wFilename)

        wChar = Mid(wFilename, n, 1)

        If Asc(wChar) >= 32 And Asc(wChar) < 255 Then
            Select Case wChar
                Case "\", "/", ":", "*", "?", "<", ">", "|", Chr(34)
                    wChar = " "
                Case Else
                    'OK
            End Select
        Else
            wChar = " "
        End If

        wResult &= wChar
    Next

    Return wResult
End Function
''' <summary>
''' ToString joins ID and Tag with a space, so ID 5 with no Tag gives "5 " because &amp; treats
''' Nothing as empty text.
''' </summary>
Class IDwithTag
    Public ID As Long
    Public Tag As String
    Public Sub New()

    End Sub
    Public Sub New(ByVal ID As Long, ByVal Tag As String)
        Me.ID = ID
        Me.Tag = Tag
    End Sub


    Public Sub New(ByVal ID As Long)
        Me.ID = ID
    End Sub
    Public Overrides Function ToString() As String
        Return ID & " " & Tag
    End Function
End Class
Class StringWithTag
    Public Text As String
    Public Tag As String
    Public Sub New()

    End Sub
    Public Sub New(ByVal Text As String)
        Me.Text = Text
    End Sub


    Public Sub New(ByVal Text As String, ByVal Tag As String)
        Me.Text = Text
        Me.Tag = Tag
    End Sub
    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class
''' <summary>
''' Collects files matching wildcard patterns such as *.mp3 under a folder and all its subfolders
''' into FilesResult, which is never cleared, so repeated calls on one instance append.
''' </summary>
Class GetFilesClass
    Public FilesResult As New List(Of String)
    Private DirList As New List(Of String)
    Public Sub GetFiles(ByVal DirPath As String, ByVal Extension() As String)
        Dim wFiles As ObjectModel.ReadOnlyCollection(Of String)

        DirList.Clear()
        ' GetFolders lists the subfolders first and the root is added after, so the root's own
        ' files come last; a file matched by two patterns is added twice.
        GetFolders(DirPath)
        DirList.Add(DirPath)

        For Each w As String In DirList

            For i As Integer = Extension.GetLowerBound(0) To Extension.GetUpperBound(0)

                Try
                    wFiles = My.Computer.FileSystem.GetFiles(w, FileIO.SearchOption.SearchTopLevelOnly, Extension(i))
                Catch ex As Exception
                    wFiles = Nothing
                End Try

                If wFiles IsNot Nothing Then
                    For Each c As String In wFiles
                        FilesResult.Add(c)
                    Next
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Adds each subfolder, then descends into it; a folder whose listing throws contributes none
    ''' of its children.
    ''' </summary>
    Private Sub GetFolders(ByVal wPath As String)
        Dim wDirs As ObjectModel.ReadOnlyCollection(Of String)
        Try
            wDirs = FileIO.FileSystem.GetDirectories(wPath)
        Catch ex As Exception
            Return
        End Try
        For Each ss As String In wDirs
            DirList.Add(ss)
            GetFolders(ss)
        Next


    End Sub
End Class
''' <summary>
''' The serializer follows the object's runtime type; any exception, including Obj being Nothing,
''' yields False instead of propagating.
''' </summary>
Public Shared Function SerializeOBJ_ToFile(ByVal FilePath As String, ByVal Obj As Object) As Boolean
    Try
        Dim xmlWriterSettings As New Xml.XmlWriterSettings()
        xmlWriterSettings.Indent = True
        Using xmlW As Xml.XmlWriter = Xml.XmlWriter.Create(FilePath, xmlWriterSettings)
        Dim wSerializer As New Xml.Serialization.XmlSerializer(Obj.GetType())
        wSerializer.Serialize(xmlW, Obj)
        xmlW.Close()
        End Using

        Return True
    Catch ex As Exception
        Return False
    End Try

End Function

''' <summary>
''' Obj must hold an instance on entry because its runtime type chooses the serializer; it is
''' replaced only after a successful read, so on failure or a missing file it keeps its old value.
''' </summary>
Public Shared Function DeSerializeOBJ_FromFile(ByVal FilePath As String, ByRef Obj As Object) As Boolean

    If IO.File.Exists(FilePath) = True Then
        Try
            Using xmlR As Xml.XmlReader = Xml.XmlReader.Create(FilePath)
            Dim serializerDes As New Xml.Serialization.XmlSerializer(Obj.GetType())
            Obj = serializerDes.Deserialize(xmlR)
            xmlR.Close()
            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try
    End If

    Return False

End Function
End Class
