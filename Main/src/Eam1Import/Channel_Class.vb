' Holds one channel's mixer settings read from project XML, together with its event store (CDC)
' and its effect chain container. LoadXMLData checks the Channel_Class master tag, optionally
' reads the ID and loads the scalar settings. Only when LoadSubClasses is set does it replace the
' FX container and the event store with fresh objects filled from the FX and Events elements. The
' constructor already creates an empty event store, so CDC is set before any load.
Namespace Eam1Import
Friend Class Channel_Class

    'Accessable variables:
    '   Mute, Volume, Pan
    Public CDC As ChannelDataClass

    Public volume As Integer
    Public pan As Integer
    Public Mute As Boolean
    Public Solo As Boolean
    Public FXPack_Name As String
    Public Voice_Removal As Integer
    Public Pitch As Integer
    Public Title As String
    Public Gain As Double
    Public LiveStatus As Boolean

    '
    '
    '   ClassID
    '
    '
    Private privClassID As Double
    '
    '
    '   ChannelMode
    '
    '
    Private privChannelMode As ChannelMode_Values
    '
    '   FXChainContainerOBJ
    '
    '
    Public FXChainContainerOBJ As FX_ChainContainer_Class

    Private Sub Class_Initialize_Renamed()
        CDC = New ChannelDataClass
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public ReadOnly Property ClassID() As Double
        Get
            ClassID = privClassID 'Note: this is used to check if the class has been loaded
        End Get
    End Property

    '
    '
    '   ChannelMode
    '
    '
    Public Property ChannelMode() As ChannelMode_Values
        Get
            ChannelMode = privChannelMode
        End Get
        Set(ByVal Value As ChannelMode_Values)
            ' Static in an instance property keeps one count per Channel_Class object, so the
            ' second and later sets on the same channel show a message box yet still store the new
            ' mode.
            Static SetCallCount As Integer
            If SetCallCount > 0 Then MsgBox("Channel_Class::ChannelMode already called")
            privChannelMode = Value
            SetCallCount = SetCallCount + 1
        End Set
    End Property

    ''' <summary>
    ''' Shows a message and returns False for music channels instead of the stored LiveStatus.
    ''' </summary>
    Private Function GetLiveStatus() As Boolean
        If privChannelMode = ChannelMode_Values.Music Then
            MsgBox("Channel_Class::GetLiveStatus not available for music channels")
            Exit Function
        End If
        GetLiveStatus = LiveStatus
    End Function


    '
    '
    '
    '   Miscelaneous Subs/Functions
    '
    '
    '
    Public Sub SetDefaultValues(Optional ByVal UseChannelCounter As Boolean = True)
        ' Solo, FXPack_Name and LiveStatus keep their current values, and Gain becomes 0 here
        ' while LoadXMLData defaults it to 1.
        volume = 80
        pan = 0
        Mute = False
        Voice_Removal = 0

        Pitch = 0
        Gain = 0
        Title = "New Channel"
    End Sub
    '
    '
    ' LoadXMLData
    '
    '
    Public Function LoadXMLData(ByVal XMLData As String, ByVal AssignNewIDs As Boolean, ByVal LoadSubClasses As Boolean, ByVal ShowWarnings As Boolean, ByVal Project As ProjectFile_Class) As Boolean
        Dim XMLReaderOBJ As UTIL_XMLRead
        Dim Element_String As String
        '
        XMLReaderOBJ = New UTIL_XMLRead
        XMLReaderOBJ.HasMasterTag = True
        XMLReaderOBJ.SetXMLString(XMLData)
        '
        '********************************************************************************
        '   Check the XML node type for validity
        '********************************************************************************
        If LCase(XMLReaderOBJ.MasterTag) = LCase("Channel_Class") = False Then
            Exit Function 'Invalid node type
        End If

        '********************************************************************************
        '   Get the channels ID value
        '********************************************************************************
        If AssignNewIDs = True Then
        Else
            '
            '   Get the channel ID
            '
            XMLReaderOBJ.ReadElement("ID", privClassID, -1)
            ' A missing ID element leaves -1 and rejects the channel before any setting has been
            ' read.
            If privClassID = -1 Then Exit Function 'Invalid channel ID
        End If

        '********************************************************************************
        '   Load data from XML
        '********************************************************************************
        XMLReaderOBJ.ReadElement("Title", Title, "")
        XMLReaderOBJ.ReadElement("FXPack_Name", FXPack_Name, "")
        XMLReaderOBJ.ReadElement("Voice_Removal", Voice_Removal, 0)
        XMLReaderOBJ.ReadElement("Pitch", Pitch, 0)
        XMLReaderOBJ.ReadElement("Volume", volume, 100)
        XMLReaderOBJ.ReadElement("Pan", pan, 0)
        XMLReaderOBJ.ReadElement("Mute", Mute, False)
        XMLReaderOBJ.ReadElement("Solo", Solo, False)
        XMLReaderOBJ.ReadElement("Gain", Gain, 1)
        XMLReaderOBJ.ReadElement("LiveStatus", LiveStatus, False)
        ' -1 marks an absent mode; the check below uses it to stop before any sub class is built,
        ' after the scalar fields are already set.
        XMLReaderOBJ.ReadElement("ChannelMode", privChannelMode, -1)

        '********************************************************************************
        '   Read class containers
        '********************************************************************************
        If privChannelMode = -1 Then Exit Function

        If LoadSubClasses Then
            '
            '   FXChainContainerOBJ
            '
            FXChainContainerOBJ = New FX_ChainContainer_Class
            XMLReaderOBJ.ReadElement("FX", Element_String, "", True)
            FXChainContainerOBJ.LoadXMLData(Element_String, AssignNewIDs)
            '
            '
            '   CDC
            '
            CDC = New ChannelDataClass
            XMLReaderOBJ.ReadElement("Events", Element_String, "", True)
            LoadXMLData = CDC.LoadXMLData(Element_String, AssignNewIDs, ShowWarnings, Project)
        Else
            LoadXMLData = True
        End If

    End Function

End Class
End Namespace
