' Holds one wave event read from project XML: the audio file path, gain, a start and an end in
' milliseconds, fade points and a title. It also holds two fast-export fields, which
' ChannelDataClass.FastExport_ClearFlags resets. LoadXMLData fills the fields from an element
' whose master tag must be Event_Wave_Class. GetEventLength derives the span from StartMS and
' EndMS.
Namespace Eam1Import
Friend Class CDC_Event_Wave_Class

    Const Const_Resizable As Boolean = True

    Public FilePath As String
    Public GainFactor As Double
    '
    Public StartMS As Integer
    Public EndMS As Integer

    Public fadeIn_EndMS As Integer
    Public fadeOut_StartMS As Integer

    '
    Public Title As String
    '
    '
    '   The following data is used by the fast export module
    '
    '
    Public FastExport_Played As Boolean
    Public FastExport_Handle As Integer


    Public ReadOnly Property Resizable() As Boolean
        Get
            Resizable = Const_Resizable
        End Get
    End Property

    ''' <summary>
    ''' Returns True only after the master tag matched, compared case-insensitively; a different tag
    ''' leaves every field untouched and returns False. Absent elements fall back to the defaults
    ''' passed to ReadElement.
    ''' </summary>
    Public Function LoadXMLData(ByVal XMLData As String, ByVal ShowWarnings As Boolean, ByVal Project As ProjectFile_Class) As Boolean
        Dim Element_String As String
        Dim XMLReaderOBJ As UTIL_XMLRead
        '
        XMLReaderOBJ = New UTIL_XMLRead
        XMLReaderOBJ.HasMasterTag = True
        XMLReaderOBJ.SetXMLString(XMLData)

        '********************************************************************************
        '   Select XML node
        '********************************************************************************
        If LCase(XMLReaderOBJ.MasterTag) = LCase("Event_Wave_Class") = False Then Exit Function

        '********************************************************************************
        '   Load data from XML
        '********************************************************************************
        XMLReaderOBJ.ReadElement("FilePath", FilePath, "")
        If ShowWarnings = True Then
            If FilePath = "" Or IO.File.Exists(Project.FixAudioFilePath(FilePath)) = False Then
            End If
        End If
        XMLReaderOBJ.ReadElement("Title", Title, "Untitled")
        XMLReaderOBJ.ReadElement("GainFactor", GainFactor, 1)
        XMLReaderOBJ.ReadElement("StartMS", StartMS, 0)
        XMLReaderOBJ.ReadElement("EndMS", EndMS, 0)
        ' Missing fade elements leave -1 in both fade fields rather than a position.
        XMLReaderOBJ.ReadElement("FadeIn_EndMS", fadeIn_EndMS, -1)
        XMLReaderOBJ.ReadElement("FadeOut_StartMS", fadeOut_StartMS, -1)

        Return True 'Sucessfully loaded the event

    End Function

    Public Function GetEventLength() As Double
        ' Plain subtraction, so StartMS 500 and EndMS 1500 gives 1000; an end before the start
        ' gives a negative length.
        GetEventLength = (EndMS - StartMS)
    End Function

End Class
End Namespace
