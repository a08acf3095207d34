' Models an imported audio project: music and voice channels kept in two growable arrays with
' separate live counts, plus a mark list and a metronome. LoadProject checks that a "<name> -
' Audio files" folder exists beside the project file, reads the file and checks its format
' version. It then passes the inner Data element to LoadXMLData, which rebuilds the counters,
' marks, metronome and both channel arrays from nested XML fragments. Index-based lookups treat
' the channels as one sequence, music first and then voice. Most util_ helpers find a channel by
' ClassID and query its CDC event data. AudioPath, set while loading, is the base used by
' FixAudioFilePath.
Namespace Eam1Import

Friend Class ProjectFile_Class
    ''' <summary>
    ''' The minimum and the current format are both "1.0", so only files whose FileVersion evaluates
    ''' to 1 are accepted.
    ''' </summary>
    Private Const SaveFileFormat_MinVersion As String = "1.0"

    Private Const SaveFileFormat As String = "1.0"

    Public MarkList As MarkList_Class
    Public Metronome As Metronome_Class

    ''' <summary>
    ''' Arrays keep spare slots. Only indexes 0 to the matching _C count minus one hold live
    ''' channels.
    ''' </summary>
    Private VoiceChannelArray() As Channel_Class
    Private MusicChannelArray() As Channel_Class
    Private VoiceChannelArray_C As Integer
    Private MusicChannelArray_C As Integer

    Private wProjectPath As String
    Private AudioPath As String
    Private isNewProject As Boolean

    Public wasModified As Boolean
    Private privClassID As Double

    Public chn_Voice_ChannelCounter As Integer
    Public chn_Music_ChannelCounter As Integer
    Public Counter_MarkN As Integer

    ''' <summary>
    ''' When the count passes the upper bound, the array grows to ten slots beyond the current
    ''' count. For example, count 11 with upper bound 10 gives a ReDim to 20. The new channel is put
    ''' in Voice mode, and its ClassID, not its index, is the value returned.
    ''' </summary>
    Private Function Chn_AddNewVoiceChannel_To_Project() As Integer
        'Contains the ID of the channel

        If VoiceChannelArray_C > UBound(VoiceChannelArray) Then
            ' Preserve keeps the existing channel references in place while the array grows.
            ReDim Preserve VoiceChannelArray((VoiceChannelArray_C + 9))
        End If

        Chn_AddNewVoiceChannel_To_Project = VoiceChannelArray_C
        VoiceChannelArray(VoiceChannelArray_C) = New Channel_Class
        Chn_AddNewVoiceChannel_To_Project = VoiceChannelArray(VoiceChannelArray_C).ClassID
        VoiceChannelArray(VoiceChannelArray_C).ChannelMode = ChannelMode_Values.Voice

        VoiceChannelArray_C = VoiceChannelArray_C + 1

    End Function
    Public Function Chn_GetVoiceChannel_TotalN() As Integer
        Chn_GetVoiceChannel_TotalN = VoiceChannelArray_C

    End Function

    ''' <summary>
    ''' Linear search over the live slots that returns Nothing when no ClassID matches. Any error
    ''' inside the loop is skipped instead of raised.
    ''' </summary>
    Public Function Chn_GetVoiceChannelObj_by_ID(ByVal ClassID As Double) As Channel_Class
On Error Resume Next
        Dim i As Integer

        For i = 0 To VoiceChannelArray_C - 1
            If VoiceChannelArray(i).ClassID = ClassID Then
                Chn_GetVoiceChannelObj_by_ID = VoiceChannelArray(i)
                Exit Function
            End If
        Next

        Chn_GetVoiceChannelObj_by_ID = Nothing

    End Function

    ''' <summary>
    ''' For an index outside the array, the error is suppressed and the result stays Nothing.
    ''' </summary>
    Public Function Chn_GetVoiceChannelObj_by_Index(ByVal i As Integer) As Channel_Class
On Error Resume Next

        Chn_GetVoiceChannelObj_by_Index = VoiceChannelArray(i)


    End Function

    ''' <summary>
    ''' Same growth and return rules as the voice version, but the channel is put in Music mode.
    ''' </summary>
    Private Function Chn_AddNewMusicChannel_To_Project() As Integer
        'Contains the ID of the channel

        If MusicChannelArray_C > UBound(MusicChannelArray) Then
            ReDim Preserve MusicChannelArray((MusicChannelArray_C + 9))
        End If

        Chn_AddNewMusicChannel_To_Project = MusicChannelArray_C
        MusicChannelArray(MusicChannelArray_C) = New Channel_Class
        Chn_AddNewMusicChannel_To_Project = MusicChannelArray(MusicChannelArray_C).ClassID
        MusicChannelArray(MusicChannelArray_C).ChannelMode = ChannelMode_Values.Music

        MusicChannelArray_C = MusicChannelArray_C + 1

    End Function

    Public Function Chn_GetMusicChannel_TotalN() As Integer
        Chn_GetMusicChannel_TotalN = MusicChannelArray_C

    End Function

    Public Function Chn_GetMusicChannelObj_by_ID(ByVal ClassID As Double) As Channel_Class
On Error Resume Next
        Dim i As Integer

        For i = 0 To MusicChannelArray_C - 1
            If MusicChannelArray(i).ClassID = ClassID Then
                Chn_GetMusicChannelObj_by_ID = MusicChannelArray(i)
                Exit Function
            End If
        Next

        Chn_GetMusicChannelObj_by_ID = Nothing

    End Function

    Public Function Chn_GetMusicChannelObj_by_Index(ByVal i As Integer) As Channel_Class
On Error Resume Next

        Chn_GetMusicChannelObj_by_Index = MusicChannelArray(i)

    End Function

    ''' <summary>
    ''' Music channels are searched before voice channels, so if a ClassID appears in both lists,
    ''' the music channel is returned.
    ''' </summary>
    Public Function Chn_GetChannelClassObj_by_ID(ByVal ClassID As Double) As Channel_Class

        Chn_GetChannelClassObj_by_ID = Chn_GetMusicChannelObj_by_ID(ClassID)

        If Chn_GetChannelClassObj_by_ID Is Nothing Then
            Chn_GetChannelClassObj_by_ID = Chn_GetVoiceChannelObj_by_ID(ClassID)
        End If

    End Function

    ''' <summary>
    ''' Combined index, music first. With 3 music and 2 voice channels, i=4 maps to voice index 1,
    ''' and i=5 falls past both lists and returns Nothing.
    ''' </summary>
    Public Function Chn_GetChannelObj_by_Index(ByVal i As Integer) As Channel_Class

        If i < Chn_GetMusicChannel_TotalN() Then
            Chn_GetChannelObj_by_Index = Chn_GetMusicChannelObj_by_Index(i)
        Else
            i = i - Chn_GetMusicChannel_TotalN()
            If i < Chn_GetVoiceChannel_TotalN() Then
                Chn_GetChannelObj_by_Index = Chn_GetVoiceChannelObj_by_Index(i)
            End If

        End If

    End Function

    Public Function Chn_GetChannelClass_TotalN() As Integer
        Chn_GetChannelClass_TotalN = Chn_GetMusicChannel_TotalN() + Chn_GetVoiceChannel_TotalN()
    End Function

    ''' <summary>
    ''' Both arrays start with 11 slots (0 to 10) and zero live channels. Mark numbering starts at
    ''' 1.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Dim i As Integer

        i = 0
        ReDim VoiceChannelArray(10)
        ReDim MusicChannelArray(10)

        Counter_MarkN = 1

    End Sub

    ''' <summary>
    ''' InitializeClass must run after the array setup so the mark list, metronome and channel
    ''' counters exist before any load.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
        InitializeClass()
    End Sub

    Public ReadOnly Property ProjectPath() As String
        Get
            ProjectPath = wProjectPath
        End Get
    End Property

    Public ReadOnly Property ClassID() As Double
        Get
            ClassID = privClassID
        End Get
    End Property

    ''' <summary>
    ''' Calling this again replaces the mark list and metronome with new objects and resets both
    ''' channel counters, but leaves the channel arrays untouched. Its return value is never
    ''' assigned, so it is always False.
    ''' </summary>
    Public Function InitializeClass() As Boolean
        MarkList = New MarkList_Class
        Metronome = New Metronome_Class

        chn_Voice_ChannelCounter = 1
        chn_Music_ChannelCounter = 1
    End Function

    ''' <summary>
    ''' Returns True and flags the project as new only when privGetNewProjectPath gives a non-empty
    ''' path. Otherwise it returns False.
    ''' </summary>
    Public Function CreateNewProject() As Boolean
        AudioPath = privGetNewProjectPath()

        If AudioPath = "" Then Exit Function
        CreateNewProject = True
        isNewProject = True

    End Function

    ''' <summary>
    ''' Error suppression starts only after the channel lookup and event fetch, so it covers just
    ''' the length read. If no event object came back, the result stays 0.
    ''' </summary>
    Public Function util_GetEvent_Length(ByVal ChannelClassID As Double, ByVal EventID As Integer) As Double

        Dim EventOBJ As CDC_Event_Wave_Class
        Dim ChannelClass As Channel_Class

        ChannelClass = Chn_GetChannelClassObj_by_ID(ChannelClassID)
        ChannelClass.CDC.GetEventOBJ(EventID, EventOBJ)

On Error Resume Next
        util_GetEvent_Length = EventOBJ.GetEventLength

    End Function

    ''' <summary>
    ''' Returns -1 for an unknown channel. Otherwise it returns the position written by
    ''' GetEventData.
    ''' </summary>
    Public Function util_GetEvent_TimePos(ByVal ChannelClassID As Double, ByVal EventID As Integer) As Double

        Dim EventOBJ As CDC_Event_Wave_Class
        Dim ChannelClass As Channel_Class
        Dim TimePos As Double

        Dim ChannelModeX As Integer

        ChannelClass = Chn_GetChannelClassObj_by_ID(ChannelClassID)
        If ChannelClass Is Nothing Then
            util_GetEvent_TimePos = -1
            Exit Function
        End If

        ChannelClass.CDC.GetEventData(EventID, ChannelModeX, TimePos)
        util_GetEvent_TimePos = TimePos

    End Function

    ''' <summary>
    ''' Follows the same pattern as util_GetEvent_Length. If the event object is missing, the result
    ''' stays False.
    ''' </summary>
    Public Function util_GetEvent_ResizableProperty(ByVal ChannelClassID As Double, ByVal EventID As Integer) As Boolean

        Dim EventOBJ As CDC_Event_Wave_Class
        Dim ChannelClass As Channel_Class

        ChannelClass = Chn_GetChannelClassObj_by_ID(ChannelClassID)
        ChannelClass.CDC.GetEventOBJ(EventID, EventOBJ)

On Error Resume Next
        util_GetEvent_ResizableProperty = EventOBJ.Resizable

    End Function

    ''' <summary>
    ''' The event object comes back through the ByRef argument. The Boolean result is never
    ''' assigned, so callers must check waveEventOBJ instead.
    ''' </summary>
    Public Function util_GetEvent_OBJ(ByVal ChannelClassID As Double, ByVal EventID As Integer, ByRef waveEventOBJ As CDC_Event_Wave_Class) As Boolean
        Dim ChannelClass As Channel_Class

        ChannelClass = Chn_GetChannelClassObj_by_ID(ChannelClassID)
        ChannelClass.CDC.GetEventOBJ(EventID, waveEventOBJ)

    End Function

    ''' <summary>
    ''' Errors are suppressed, so passing Nothing yields 0.
    ''' </summary>
    Public Function util_GetEventOBJ_Length(ByRef waveEventOBJ As CDC_Event_Wave_Class) As Double
On Error Resume Next
        util_GetEventOBJ_Length = waveEventOBJ.GetEventLength

    End Function

    Public Function util_GetChannelTitle(ByVal ChannelClassID As Double) As String

        Dim ChannelClass As Channel_Class
        ChannelClass = Chn_GetChannelClassObj_by_ID(ChannelClassID)
        util_GetChannelTitle = ChannelClass.Title

    End Function

    ''' <summary>
    ''' Channel length is the largest end point (position plus length) over all its events. The walk
    ''' goes from GetFirstEvent_ID through GetNextEvent_ID until -1. Events at 0 with length 5 and
    ''' at 3 with length 10 give 13. A channel with no events gives 0.
    ''' </summary>
    Public Function util_GetChannelLength(ByVal ChannelClassID As Double) As Double

        Dim ChannelClass As Channel_Class
        Dim tempNum As Double
        Dim EventID As Integer
        Dim EventPos As Double
        Dim ChannelModeX As Integer
        Dim tempPos2 As Double
        Dim CDCX As ChannelDataClass

        ChannelClass = Chn_GetChannelClassObj_by_ID(ChannelClassID)
        CDCX = ChannelClass.CDC

        EventID = CDCX.GetFirstEvent_ID()
        Do While EventID <> -1
            CDCX.GetEventData(EventID, ChannelModeX, EventPos)
            tempPos2 = EventPos + util_GetEvent_Length(ChannelClassID, EventID)

            If tempPos2 > tempNum Then
                tempNum = tempPos2
            End If
            EventID = CDCX.GetNextEvent_ID(EventID)
        Loop

        CDCX = Nothing

        util_GetChannelLength = tempNum

    End Function
    'Get length of longest channel
    Public Function util_GetProjectLength() As Double
        Dim i As Integer
        Dim TempNum As Double
        Dim MaxLength As Double
        Dim ChannelClass As Channel_Class

        Dim J As Integer
        J = Chn_GetChannelClass_TotalN()

        ' Walks the combined indexes 0 to J-1, music then voice. With no channels the loop does
        ' not run and the result is 0.
        For i = 1 To J
            ChannelClass = Chn_GetChannelObj_by_Index(i - 1)
            TempNum = util_GetChannelLength(ChannelClass.ClassID)
            If TempNum > MaxLength Then
                MaxLength = TempNum
            End If
        Next

        util_GetProjectLength = MaxLength

    End Function

    ''' <summary>
    ''' Same maximum as util_GetProjectLength, but over music channels only.
    ''' </summary>
    Public Function util_GetMusicChannels_MaxLength() As Double
        Dim i As Integer
        Dim TempNum As Double
        Dim MaxLength As Double
        Dim ChannelClass As Channel_Class

        Dim J As Integer
        J = Chn_GetMusicChannel_TotalN()

        For i = 1 To J
            ChannelClass = Chn_GetMusicChannelObj_by_Index(i - 1)
            TempNum = util_GetChannelLength(ChannelClass.ClassID)
            If TempNum > MaxLength Then
                MaxLength = TempNum
            End If
        Next

        util_GetMusicChannels_MaxLength = MaxLength
    End Function
    Private Function privGetNewProjectPath() As String
        Dim WritePath As String

    End Function
    Public Function GetAudioPath() As String
        GetAudioPath = AudioPath
    End Function

    Public Function GetXMLData() As String

    End Function

    ''' <summary>
    ''' Returns True only when the master tag is ProjectFile_Class. With AssignNewIDs False, the
    ''' stored ID is required. AssignNewIDs is also passed on to the mark list and every channel. A
    ''' failed mark load shows a message but the load continues.
    ''' </summary>
    Public Function LoadXMLData(ByVal XMLData As String, ByVal AssignNewIDs As Boolean, ByVal LoadRecorderData As Boolean, ByVal ShowWarnings As Boolean) As Boolean
        Dim XMLRead As New UTIL_XMLRead
        Dim XMLData_Temp As String
        Dim SingleError As Boolean
        Dim Count_Error As Integer

        XMLRead.HasMasterTag = True
        XMLRead.SetXMLString(XMLData)

        If LCase(XMLRead.MasterTag) = LCase("ProjectFile_Class") Then
            If AssignNewIDs = True Then
                'Dont load form ID
            Else
                XMLRead.ReadElement("ID", privClassID, -1, False)
                ' The -1 default doubles as the missing-ID marker. Returning here happens before
                ' any counter, mark or channel is changed.
                If privClassID = -1 Then Exit Function
            End If

            XMLRead.ReadElement("Counter_MarkN", Counter_MarkN, 1, False)
            XMLRead.ReadElement("chn_Music_ChannelCounter", chn_Music_ChannelCounter, 1, False)
            XMLRead.ReadElement("chn_Voice_ChannelCounter", chn_Voice_ChannelCounter, 1, False)

            XMLRead.ReadElement("Marks", XMLData_Temp, "", True)
            If MarkList.LoadXMLData(XMLData_Temp, AssignNewIDs) = False Then
                MsgBox("Error loading marks", MsgBoxStyle.Exclamation)
            End If

            If LoadRecorderData = True Then
                XMLRead.ReadElement("Recorder", XMLData_Temp, "", True)
            End If

            XMLRead.ReadElement("Metronome", XMLData_Temp, "", True)
            ' Passing False loads the full metronome settings, not just the undo subset.
            Call Metronome.LoadXMLData(XMLData_Temp, False)

            Dim ObjectCount As Integer
            Dim i As Integer
            '--------------------------------------
            '----------- Music Channels
            '--------------------------------------
            ObjectCount = 0
            ' The stored count decides how many item elements are read. The ReDim drops all
            ' previously held music channels and allocates count+6 slots.
            XMLRead.ReadElement("MusicChannelArray_C", MusicChannelArray_C, 0, False)
            ReDim MusicChannelArray(MusicChannelArray_C + 5)

            For i = 0 To MusicChannelArray_C - 1
                ' Items are looked up by an attribute-qualified tag, for example MusicChannel
                ' item="0".
                XMLRead.ReadElement("MusicChannel item=""" & i & """", XMLData_Temp, "", True)

                'Load the channel
                MusicChannelArray(ObjectCount) = New Channel_Class
                ' ObjectCount only advances on success, so a failed slot is overwritten on the
                ' next pass and the loaded channels stay packed. With 4 stored channels where item
                ' 2 fails, 3 channels end up at indexes 0 to 2, and the error count rises by 1.
                If MusicChannelArray(ObjectCount).LoadXMLData(XMLData_Temp, AssignNewIDs, True, ShowWarnings, Me) = True Then
                    ObjectCount = ObjectCount + 1
                Else
                    Count_Error = Count_Error + 1
                End If
            Next

            ' The live count becomes the number actually loaded, not the stored count.
            MusicChannelArray_C = ObjectCount


            '--------------------------------------
            '----------- Voice Channels
            '--------------------------------------
            ObjectCount = 0
            ' Same rebuild as for music channels. Voice failures add to the same error count.
            XMLRead.ReadElement("VoiceChannelArray_C", VoiceChannelArray_C, 0, False)
            ReDim VoiceChannelArray(VoiceChannelArray_C + 5)

            For i = 0 To VoiceChannelArray_C - 1
                XMLRead.ReadElement("VoiceChannel item=""" & i & """", XMLData_Temp, "", True)

                'Load the channel
                VoiceChannelArray(ObjectCount) = New Channel_Class
                If VoiceChannelArray(ObjectCount).LoadXMLData(XMLData_Temp, AssignNewIDs, True, ShowWarnings, Me) = True Then
                    ObjectCount = ObjectCount + 1
                Else
                    Count_Error = Count_Error + 1
                End If
            Next

            VoiceChannelArray_C = ObjectCount

            If Count_Error > 0 Then
                ' The total is successes plus failures. With 3 music and 2 voice channels loaded
                ' and 1 failure, the message reads "Error loading 1 of 6".
                MsgBox("Error loading " & Count_Error & " of " & (MusicChannelArray_C + VoiceChannelArray_C + Count_Error) & " channel(s)")
            End If

            LoadXMLData = True
        End If

    End Function
    Public Function SaveProject(ByVal BackupMode As Boolean, Optional ByVal FilePath As String = "") As Boolean


        Dim TempProjectPath As String
        Dim XMLData As String

    End Function


    ''' <summary>
    ''' Requires the audio folder beside the file and a non-empty file. The outer tag must be
    ''' AudioProject, the format version must be supported and the inner Data element must be
    ''' present. Any other outer tag returns False with no message.
    ''' </summary>
    Public Function LoadProject(ByRef FilePath As String) As Boolean

        Dim XMLData As String
        Dim LoadError As Boolean 'True If there was an error
        Dim XMLRead As New UTIL_XMLRead
        Dim tempString As String
        Dim Version As String
        Dim TempPath As String

        TempPath = ""

        'First, make sure the directory exists
        tempString = RemoveFilenameExtension(FilePath) & " - Audio files"
        If IO.Directory.Exists(tempString) = False Then
            MsgBox("Folder does not exist:" & vbNewLine & tempString, MsgBoxStyle.Exclamation, "Error loading file")
            LoadProject = False
            Exit Function
        End If

        'Make sure file exists
        If System.IO.File.Exists(FilePath) = False Then Return False

        XMLData = System.IO.File.ReadAllText(FilePath)
        If XMLData = "" Then
            MsgBox("File is empty", MsgBoxStyle.Exclamation, "Error loading file")
            Return False
        End If

        ' The XML header is removed before parsing so the master tag is read from the project
        ' element.
        Util.RemoveXMLHeader(XMLData)

        XMLRead.ReadElementType = False
        XMLRead.HasMasterTag = True
        XMLRead.SetXMLString(XMLData)

        ' AudioPath is set before the version and data checks, so it keeps the new folder even if
        ' the load fails later.
        AudioPath = tempString

        If LCase(XMLRead.MasterTag) = LCase("AudioProject") Then
            ' A missing FileVersion reads as "-1". Val gives -1, which is below 1, so it shows the
            ' invalid-format message. A version of "1.5" gives 1.5, which is above 1, so it shows
            ' the newer-format message.
            XMLRead.ReadElement("FileVersion", Version, "-1", False)

            'Make sure the file is a supported format
            If Val(Version) < Val(SaveFileFormat_MinVersion) Then
                'Backward compatibility not supported
                MsgBox("Invalid format version", MsgBoxStyle.Exclamation)
                Exit Function

            ElseIf Val(Version) > Val(SaveFileFormat) Then
                'Forward compatibility not supported
                MsgBox("Format version is newer than the one supported by this version" & vbNewLine & "of the software", MsgBoxStyle.Exclamation)
                Exit Function
            End If

            XMLRead.ReadElement("Data", XMLData, "", True)

            If XMLData = "" Then
                MsgBox("File data is missing", MsgBoxStyle.Exclamation)
                Exit Function
            End If

            ' Loading from a file always assigns new IDs, loads recorder data and shows warnings.
            If LoadXMLData(XMLData, True, True, True) = False Then
                MsgBox("Error loading file", MsgBoxStyle.Exclamation)
                Exit Function
            End If

            ' The project path is recorded only after a successful load.
            wProjectPath = FilePath

            Return True
        End If

    End Function

    ''' <summary>
    ''' True when GetEventData reports the event. An unknown channel gives False.
    ''' </summary>
    Public Function util_EventExists(ByVal ChannelClassID As Double, ByVal EventID As Integer) As Boolean

        Dim Pos As Double
        Dim EventOBJ As CDC_Event_Wave_Class
        Dim ChannelClass As Channel_Class
        Dim ChanMode As Integer

        ChannelClass = Chn_GetChannelClassObj_by_ID(ChannelClassID)

        If ChannelClass Is Nothing Then
            Exit Function
        End If

        If ChannelClass.CDC.GetEventData(EventID, ChanMode, Pos) = True Then
            util_EventExists = True
        End If

    End Function

    Public Function util_ChannelExists(ByVal ChannelClassID As Double) As Boolean

        Dim ChannelClass As Channel_Class

        ChannelClass = Chn_GetChannelClassObj_by_ID(ChannelClassID)

        If ChannelClass Is Nothing = True Then
            Exit Function
        End If

        util_ChannelExists = True

    End Function


    ''' <summary>
    ''' An unknown channel returns the enum's zero value.
    ''' </summary>
    Public Function util_GetChannelType(ByVal ChannelClassID As Double) As ChannelMode_Values
        Dim ChannelClass As Channel_Class

        ChannelClass = Chn_GetChannelClassObj_by_ID(ChannelClassID)
        If ChannelClass Is Nothing = True Then
            Exit Function
        End If

        util_GetChannelType = ChannelClass.ChannelMode

    End Function

    ''' <summary>
    ''' Returns -1 when there are no channels. Otherwise it returns the first music channel, or the
    ''' first voice channel if there are no music channels.
    ''' </summary>
    Public Function util_GetFirstChannelID() As Double
        Dim ChannelClass As Channel_Class

        util_GetFirstChannelID = -1
        ChannelClass = Chn_GetChannelObj_by_Index(0)
        If ChannelClass Is Nothing = True Then
            Exit Function
        End If

        util_GetFirstChannelID = ChannelClass.ClassID

    End Function

    ''' <summary>
    ''' Scans music then voice channels and stops at the first soloed one. Empty slots are skipped.
    ''' </summary>
    Public Function util_SoloEnabled() As Boolean
        Dim i As Integer
        Dim J As Integer
        Dim ChannelClass As Channel_Class

        J = Chn_GetChannelClass_TotalN()

        For i = 1 To J
            ChannelClass = Chn_GetChannelObj_by_Index(i - 1)
            If ChannelClass Is Nothing = False Then
                If ChannelClass.Solo = True Then
                    util_SoloEnabled = True
                    Exit For
                End If
            End If
        Next

    End Function

    'Adds the project file parent directory to the audio file if it does not arleady have it
    Public Function FixAudioFilePath(ByRef FilePath As String) As String
        ' A path containing a colon counts as absolute and is returned unchanged. Otherwise it is
        ' joined to AudioPath with exactly one backslash, so "a.wav" and "\a.wav" both become
        ' AudioPath\a.wav.
        If InStr(FilePath, ":") = 0 Then
            If Left(FilePath, 1) = "\" Then
                FixAudioFilePath = AudioPath & FilePath
            Else
                FixAudioFilePath = AudioPath & "\" & FilePath
            End If

        Else
            FixAudioFilePath = FilePath
        End If
    End Function

    Private Function RemoveFilenameExtension(Filename As String) As String
        ' Keeps the directory and drops only the last extension, so "C:\p\song.audioproj" becomes
        ' "C:\p\song".
        Return System.IO.Path.GetDirectoryName(Filename) & "\" & System.IO.Path.GetFileNameWithoutExtension(Filename)
    End Function

    'Check if project is an EAM1 project
    Public Shared Function Check_If_EAM1_Project(Filename As String) As Boolean
        ' The extension is compared case-insensitively. AndAlso means the file is read only when
        ' the extension matches, and the text must then contain "<AudioProject>" exactly.
        If StrComp(System.IO.Path.GetExtension(Filename), ".audioproj", CompareMethod.Text) = 0 AndAlso _
            System.IO.File.ReadAllText(Filename).Contains("<AudioProject>") Then

            Return True
        End If

        Return False
    End Function

End Class
End Namespace
