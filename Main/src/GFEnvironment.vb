' Probes the machine for optional media support. It checks whether a LAME MP3 encoder is
' available, caching the answer for the rest of the process, and reads Windows Media Player's list
' of monitored track folders from the current user's registry.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Public Class GFEnvironment

  <DllImport("kernel32", SetLastError:=True)> _
  Private Shared Function LoadLibrary(ByVal lpFileName As String) As IntPtr
  End Function
  <DllImport("kernel32", SetLastError:=True)> _
  Private Shared Sub FreeLibrary(ByVal handle As IntPtr)
  End Sub

  ''' <summary>
  ''' Nothing means not yet probed. After the first call the cached answer is returned, so an
  ''' encoder installed later is not seen until restart.
  ''' </summary>
  Private Shared LamePrevResult As Nullable(Of Boolean) = Nothing
  Public Shared Function IsLAMEPresent() As Boolean
    If LamePrevResult Is Nothing Then
      ' Without kernel32 (Mono), MP3 export runs the external encoder (My.Settings.MPEEncoder),
      ' which hands on to lame: both must be there.
      If Environment.OSVersion.Platform = PlatformID.Unix Then
        LamePrevResult = IO.File.Exists(Util.GetAbsolutePath(My.Settings.MPEEncoder, True)) AndAlso
          Environment.GetEnvironmentVariable("PATH").Split(IO.Path.PathSeparator).Any(Function(d) IO.File.Exists(IO.Path.Combine(d, "lame")))
        Return LamePrevResult
      End If
      ' Loading the library only to test that it exists; the handle is freed again at once.
      Dim hModule As IntPtr = LoadLibrary("lame_enc.dll")
      If hModule = IntPtr.Zero Then
        LamePrevResult = False
        Return False
      Else
        FreeLibrary(hModule)
        LamePrevResult = True
        Return True
      End If
    Else
      Return LamePrevResult
    End If
  End Function


  Public Shared Function GetWindowsMediaFolders() As List(Of String)
    Dim k As RegistryKey = Nothing
    Try
      k = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Microsoft\MediaPlayer\Preferences\")
    Catch ex As Exception
    End Try
    ' Returns Nothing when the preferences key is missing or cannot be opened, and also when the
    ' count value is absent or not an Integer.
    If k Is Nothing Then Return Nothing
    Using k
    Dim ValueReg = k.GetValue("TrackFoldersDirectories")
    If Not ValueReg Is Nothing AndAlso TypeOf ValueReg Is Integer Then
      Dim total As Integer = CInt(ValueReg)
      Dim folderlist As New List(Of String)
      ' The Integer count N selects the numbered values TrackFoldersDirectories0 to N-1. Entries
      ' that are not strings are skipped.
      For z = 0 To ValueReg - 1
        ValueReg = k.GetValue("TrackFoldersDirectories" & z)
        If Not ValueReg Is Nothing AndAlso TypeOf ValueReg Is String Then folderlist.Add(ValueReg)
      Next
      Return folderlist
    Else
      Return Nothing
    End If
    End Using
  End Function
End Class
