' Keeps one shared Windows Media profile manager and uses it to load .prx profile files from the
' program's WM Profiles folder, and to read or change video resolutions in profiles. Init must
' create the manager before ProfileList is first read. Without it the loader returns early,
' ProfileList yields Nothing, and it retries on the next read. Free empties the list but keeps it,
' so later reads return an empty list without reloading.
Imports System.IO
Imports WindowsMediaLib
Imports WindowsMediaLib.Defs

Public Class WMUtil

    Const Profiles9Path As String = "{AppExe}\WM Profiles"
    Const SupportWM8Profiles As Boolean = False

    Private Shared wprofileList As List(Of ProfileContainer)

    Public Shared pManager As IWMProfileManager

    Public Shared Sub Free()
        If wprofileList IsNot Nothing Then wprofileList.Clear()
        If WMUtil.pManager IsNot Nothing Then WMUtil.pManager = Nothing
    End Sub


    Public Shared ReadOnly Property ProfileList() As List(Of ProfileContainer)
        Get
            If wprofileList Is Nothing Then
                GetProfileList(Util.GetAbsolutePath(Profiles9Path, False))
            End If
            Return wprofileList
        End Get

    End Property


    Public Shared Function Init() As Boolean
        Try
            WMUtils.WMCreateProfileManager(pManager)
        Catch ex As Exception
            Return False
        End Try
     
        Return True
    End Function


    ''' <summary>
    ''' Loads each .prx file in sorted name order into a new list. If listing the folder fails, the
    ''' list stays empty. If a file fails to load, a message box is shown and the remaining files
    ''' are skipped; earlier profiles stay in the list.
    ''' </summary>
    Private Shared Function GetProfileList(ByVal WM9ProfilesPath As String) As Boolean

        If pManager Is Nothing Then Return False
        wprofileList = New List(Of ProfileContainer)

        Dim pm2 As IWMProfileManager2 = CType(pManager, IWMProfileManager2)
        ' Sets the system profile version to 9 through IWMProfileManager2 before any profile is
        ' parsed.
        pm2.SetSystemProfileVersion(WMVersion.V9_0)

        Dim fileList() As String
        If WM9ProfilesPath <> "" Then
            Try
                fileList = Directory.GetFiles(WM9ProfilesPath, "*.prx")
            Catch ex As Exception

            End Try
            If fileList IsNot Nothing Then

                Array.Sort(fileList)

                Dim pdata As String
                Dim pfilename As String
                Dim tmpProfile As IWMProfile

                Try
                    For Each pfilename In fileList
                        pdata = File.ReadAllText(pfilename)
                        pManager.LoadProfileByData(pdata, tmpProfile)
                        ' Keeps the raw XML beside the parsed profile so CreateNewProfile can
                        ' rewrite it later.
                        wprofileList.Add(New ProfileContainer(tmpProfile, pdata))
                    Next
                Catch ex As Exception
                    MsgBox("Error loading WM9 Profiles", MsgBoxStyle.Critical, "Error")
                End Try

            End If
        End If

        pm2.SetSystemProfileVersion(WMVersion.V9_0)
        Return True

    End Function


    ''' <summary>
    ''' Builds a profile by plain text substitution on the XML. Only the exact, case-sensitive
    ''' attribute values right 1280, bottom 720, biwidth 1280, biheight 720 and avgtimeperframe
    ''' 333667 are replaced; any other values pass through unchanged.
    ''' </summary>
    Public Shared Function CreateNewProfile(ByVal SrcXMLData As String, ByVal newWidth As Integer, ByVal newHeight As Integer, Optional ByVal AvgTimePerFrame As Integer = -1) As IWMProfile
        Dim xmldata As String

        'force multiple of 4 width/height
        newWidth = newWidth And &HFFFC
        newHeight = newHeight And &HFFFC
        xmldata = Replace(SrcXMLData, "right=""1280""", "right=""" & newWidth & """")
        xmldata = Replace(xmldata, "bottom=""720""", "bottom=""" & newHeight & """")
        xmldata = Replace(xmldata, "biwidth=""1280""", "biwidth=""" & newWidth & """")
        xmldata = Replace(xmldata, "biheight=""720""", "biheight=""" & newHeight & """")
        ' The default of -1 keeps the template's frame time.
        If AvgTimePerFrame <> -1 Then
            xmldata = Replace(xmldata, "avgtimeperframe=""333667""", "avgtimeperframe=""" & AvgTimePerFrame & """")
        End If
        Dim tmpProfile As IWMProfile
        pManager.LoadProfileByData(xmldata, tmpProfile)
        Return tmpProfile
    End Function


    ''' <summary>
    ''' Changes only the first video stream found among stream numbers 1 to the count. It sets the
    ''' bitmap size and both rectangles, then commits them with SetMediaType and ReconfigStream.
    ''' Unlike CreateNewProfile, it does not round to a multiple of 4. Returns False when there is
    ''' no video stream.
    ''' </summary>
    Public Shared Function ChangeProfileResolution(ByRef Profile As IWMProfile, ByVal newWidth As Integer, ByVal newHeight As Integer) As Boolean
        Dim numStreams As Integer
        Profile.GetStreamCount(numStreams)

        Dim i As Integer

        For i = 1 To numStreams
            Dim pStreamConfig As IWMStreamConfig
            Profile.GetStreamByNumber(CShort(i), pStreamConfig)
            Dim pProps As IWMMediaProps = pStreamConfig

            Dim streamType As Guid
            pStreamConfig.GetStreamType(streamType)
            If streamType = MediaType.Video Then
                Dim mt As New AMMediaType
                Dim mtSize As Integer

                ' This first call passes no media type and only reports the buffer size; the
                ' second call fills mt.
                pProps.GetMediaType(Nothing, mtSize)
                mt.formatSize = mtSize
                pProps.GetMediaType(mt, mtSize)

                Dim vih As VideoInfoHeader = Util_GetVideoInfoHeader(mt)

                vih.BmiHeader.Width = newWidth
                vih.BmiHeader.Height = newHeight
                vih.TargetRect.Width = newWidth
                vih.TargetRect.Height = newHeight
                vih.SrcRect.Width = newWidth
                vih.SrcRect.Height = newHeight

                ' Writes the edited header back into mt's own format block so SetMediaType sees
                ' the new size.
                System.Runtime.InteropServices.Marshal.StructureToPtr(vih, mt.formatPtr, True)
                pProps.SetMediaType(mt)
                Profile.ReconfigStream(pStreamConfig)
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Reports the target rectangle size of the first video stream. With no video stream it returns
    ''' False and leaves the outputs unchanged.
    ''' </summary>
    Public Shared Function GetProfileResolution(ByVal Profile As IWMProfile, ByRef wWidth As Integer, ByRef wHeight As Integer) As Boolean
        Dim numStreams As Integer
        Profile.GetStreamCount(numStreams)

        Dim i As Integer

        For i = 1 To numStreams
            Dim pStreamConfig As IWMStreamConfig
            Profile.GetStreamByNumber(CShort(i), pStreamConfig)
            Dim pProps As IWMMediaProps = pStreamConfig

            Dim streamType As Guid
            pStreamConfig.GetStreamType(streamType)
            If streamType = MediaType.Video Then
                Dim mt As New AMMediaType
                Dim mtSize As Integer

                pProps.GetMediaType(Nothing, mtSize)
                mt.formatSize = mtSize
                pProps.GetMediaType(mt, mtSize)

                Dim vih As VideoInfoHeader = Util_GetVideoInfoHeader(mt)
                wWidth = vih.TargetRect.Width
                wHeight = vih.TargetRect.Height

                If Runtime.InteropServices.Marshal.IsComObject(pStreamConfig) Then Runtime.InteropServices.Marshal.ReleaseComObject(pStreamConfig)

                Return True
            End If
        Next

        Return False

    End Function


    ''' <summary>
    ''' Copies the format block into a managed VideoInfoHeader, so mt must carry a video-info
    ''' format.
    ''' </summary>
    Private Shared Function Util_GetVideoInfoHeader(ByVal mt As AMMediaType) As VideoInfoHeader

        Dim vih As New VideoInfoHeader
        System.Runtime.InteropServices.Marshal.PtrToStructure(mt.formatPtr, vih)
        Return vih
    End Function


    ''' <summary>
    ''' Pairs a parsed profile with its source XML. The name is read from the profile through a
    ''' 100-character buffer on first access and then cached. ToString returns it so list controls
    ''' show the name.
    ''' </summary>
    Public Class ProfileContainer

        Private wProfile As IWMProfile
        Private wProfileName As String
        Private fWidth As Integer
        Private fHeight As Integer
        Private wXMLData As String

        Public ReadOnly Property XMLData() As String
            Get
                Return wXMLData
            End Get
        End Property

        Public ReadOnly Property Width() As Integer
            Get
                Return fWidth
            End Get
        End Property

        Public ReadOnly Property Height() As Integer
            Get
                Return fHeight
            End Get
        End Property


        Public ReadOnly Property ProfileName() As String
            Get
                If wProfileName Is Nothing Then
                    GetProfileName()
                End If
                Return wProfileName
            End Get
        End Property

        Private Sub GetProfileName()
            Dim tmp As System.Text.StringBuilder = New System.Text.StringBuilder(100)
            Me.wProfile.GetName(tmp, 100)
            wProfileName = tmp.ToString
        End Sub

        Public ReadOnly Property Profile() As IWMProfile
            Get
                Return wProfile
            End Get
        End Property

        Public Sub New(ByVal newProfile As IWMProfile, ByVal XMLData As String)
            wProfile = newProfile
            wXMLData = XMLData
        End Sub

        Public Overrides Function ToString() As String
            Return ProfileName
        End Function
    End Class


End Class
