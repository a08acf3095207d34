' Holds the shared settings, music library and form references, copies engine and caption settings
' into the audio engine and GUI controls, and enables DPI awareness.
Option Strict Off
Option Explicit On

Imports AudioEngine

Namespace GlobalModule
Friend Module GlobalModule
	Public GlobalSettings As New GlobalSettings
    Public MusicLibrary As New MusicLibraryClass
    Public frmMainObj As frmMain
    Public frmRecordHelpObj As frmRecordHelp

	Public Sub SetupGlobalObjs()
        AE.DLLPath = Util.GetAbsolutePath(GlobalSettings.DLLPath, True)

        AE.DriverMode = GlobalSettings.Engine.AudioMode
        AE.ASIOSettings = GlobalSettings.Engine.ASIO

        AE_WDM.WDMSettings = GlobalSettings.Engine.WDM

        GUIControls.Settings.InsertCaption = "Effect"
        GUIControls.Settings.InsertPluralCaption = "Effects"
    End Sub

#Region "High DPI Support"
    ''' <summary>
    ''' Value 1 of the Windows PROCESS_DPI_AWARENESS enumeration, meaning system-wide DPI awareness
    ''' rather than per-monitor awareness.
    ''' </summary>
    Private Const PROCESS_SYSTEM_DPI_AWARE As Integer = 1

    Public Declare Function SetProcessDpiAwareness Lib "Shcore.dll" (ByVal value As Integer) As Integer
    Public Declare Function SetProcessDPIAware Lib "user32.dll" () As Boolean

    Public Sub SetDPIAwareness()
        'Try to enable DPI-awareness.
        Try
            ' If Shcore.dll or this entry point is missing, the call throws, which sends control
            ' to the user32 fallback.
            SetProcessDpiAwareness(PROCESS_SYSTEM_DPI_AWARE)
        Catch ex As Exception
            'Failed, maybe the dll/api doesn't exist - so try it the traditional way
            Try
                ' Any error here is swallowed, so startup continues without DPI awareness.
                SetProcessDPIAware()
            Catch
            End Try
        End Try

    End Sub
#End Region

End Module
End Namespace
