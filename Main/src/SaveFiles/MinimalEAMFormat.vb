' Saves and loads project channels in a minimal XML layout. SaveToFile first runs CreateFileData,
' which copies every channel and its cloned events into AudioChannelsList under fresh IDs. It
' records old-to-new pairs in NewIDsArray so that the channel order and subgroup outputs can be
' remapped. The object is then serialized inside a DalneZo_Project element after a Format element.
' LoadFromFile checks that Format element before deserializing, and LoadDataToProject builds one
' track per saved channel.
#Region "Imports"

Imports System.IO
Imports System.Xml
Imports System.Text

Imports AudioEngine
Imports Main.Util

Imports GUIControls

#End Region

Namespace SaveFiles

Public Class MinimalEAMFormat

#Region "Declarations"

    'Format description
    Public Shared Format As String = "MinimalEAMFormat01"

    ''' <summary>
    ''' Old-to-new ID pairs shared by CreateFileData and utilGetNewID; being private, it is not
    ''' written by XmlSerializer.
    ''' </summary>
    Private NewIDsArray() As NewChannelIDs

    'Misc Info
    '---------
    Private FileLoaded As Boolean

#End Region

#Region "Public Data Members"

    'Data to save
    '------------
    Public ChannelsOrder As New List(Of Int64)
    ''' <summary>
    ''' GetIDCounter increments before returning, so the first issued ID is 101, and the last issued
    ''' ID is saved with the file.
    ''' </summary>
    Public IDCounter As Int64 = 100

    Private Structure NewChannelIDs
        Public OldID As Int64
        Public NewID As Int64
    End Structure

    'Audio channels & events
    Public AudioChannelsList As New List(Of AudioChannel)

#End Region

#Region "File writing and reading"

    ''' <summary>
    ''' CreateFileData runs outside the Try, so an exception from it, such as "ID not found", leaves
    ''' this method instead of returning False. FileChanged is cleared only after a complete write.
    ''' </summary>
    Public Function SaveToFile(ByVal FilePath As String, Project As ProjectClass) As Boolean

        'Create channels to write
        CreateFileData(Project)

        Try
            Dim wr As XmlWriter
            Dim settings As New XmlWriterSettings()
            settings.Indent = True
            settings.Encoding = Encoding.UTF8
            wr = XmlWriter.Create(FilePath, settings)

            wr.WriteStartDocument()
            wr.WriteStartElement("DalneZo_Project")

            'Write the format string
            wr.WriteElementString("Format", Format)

            ' The serializer writes this object as a child element after Format, which is the
            ' layout LoadFromFile expects.
            Dim mySerializerline As New Xml.Serialization.XmlSerializer(Me.GetType())
            mySerializerline.Serialize(wr, Me)

            ' Closing the writer also closes the still open DalneZo_Project element.
            wr.Close()

            'Mark project as saved
            Project.FileChanged = False

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing when the root element is missing, the format differs (a message is shown) or
    ''' any exception occurs (its message is shown). With XmlResolver set to Nothing, external
    ''' resources are not fetched.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal FilePath As String) As MinimalEAMFormat

        Dim Project As MinimalEAMFormat = Nothing
        Dim reader As XmlTextReader = Nothing

        Try
            reader = New XmlTextReader(FilePath)
            reader.XmlResolver = Nothing

            'Search for master-tag:
            Do Until reader.IsStartElement("DalneZo_Project") = True Or reader.EOF = True
                reader.Read()
            Loop

            'Advance to the next line:
            reader.Read()
            'If the next line is not a white-line:
            Do While reader.NodeType = XmlNodeType.Whitespace And reader.EOF = False
                ' Skips whitespace nodes between the root tag and its first child.
                reader.Read()
            Loop

            If reader.EOF Then Return Nothing

            'If the first element is the format string, read it and try to align the program version:
            If reader.NodeType = XmlNodeType.Element Then
                ' ReadString reads the text of the Format element, so any other format string is
                ' rejected.
                Dim FileFormat As String = reader.ReadString()

                'Are the formats compatible ?
                If FileFormat = Format Then
                Else
                    MsgBox("Invalid format: " & FileFormat, MsgBoxStyle.Critical, "Load file")
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

            'Read the rest of the XML data:
            reader.Read()

            ' The Read above moves past the end of the Format element, so the reader sits on the
            ' serialized element that Deserialize consumes.
            Dim mySerializerline As New Xml.Serialization.XmlSerializer(GetType(MinimalEAMFormat))
            Project = CType(mySerializerline.Deserialize(reader), MinimalEAMFormat)
            reader.Close()
            Project.FileLoaded = True
            Return Project

        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        Finally
            ' The Finally closes the reader on every exit path, including the early Return Nothing
            ' cases.
            If reader IsNot Nothing Then reader.Close()
        End Try

    End Function

    Private Function GetIDCounter() As Int64
        IDCounter += 1
        Return IDCounter
    End Function

    ''' <summary>
    ''' NewIDsArray gets Count + 1 slots, of which the first Count are filled. Channels and events
    ''' share one counter. Example: two channels with three events each get IDs 101, 102-104 and
    ''' 105, 106-108. Events are cloned, so the saved data does not share event objects with the
    ''' project.
    ''' </summary>
    Private Sub CreateFileData(Project As ProjectClass)

        ReDim NewIDsArray(Project.AudioChannels.Count)
        Dim i As Integer = 0
        For Each Source In Project.AudioChannels

            Dim Dest As New AudioChannel

            Dest.ID = GetIDCounter()
            NewIDsArray(i).NewID = Dest.ID
            NewIDsArray(i).OldID = Source.ID

            'Copy the events
            '---------------
            For Each eventSource In Source.AudioEngineEvents.EventsList
                Dim eventDest As WaveEventClass
                eventDest = eventSource.Clone
                eventDest.ID = GetIDCounter()
                Dest.EventsList.Add(eventDest)
            Next

            'Copy the other properties:
            '--------------------------
            With Dest
                .InputID = Source.InputDeviceID
                .IsMusicChannel = Source.IsMusicChannel
                .Name = Source.ChannelName
                .OutputID = Source.OutputDeviceID
                .Pan = Source.Pan
                .Trim = Source.Trim
                .Volume = Source.Volume
                .EventsColorRGB = Source.EventsColorRGB
                .TitleColorIndex = Source.TitleColorIndex
            End With

            AudioChannelsList.Add(Dest)

            i += 1
        Next

        'Store the channels order:
        For i = 0 To Project.ChannelsOrder.Count - 1
            Dim ID = Project.ChannelsOrder(i)
            ' Every ID in the order must belong to a channel, or utilGetNewID throws.
            Me.ChannelsOrder.Add(utilGetNewID(ID))
        Next

        'Fix output devices:
        For Each Source In Me.AudioChannelsList
            ' An output carrying SubgroupFlag points at another channel, so its masked ID is
            ' remapped and the flag is added back; other outputs are kept as they are.
            If (Source.OutputID And Project_Audio.SubgroupFlag) > 0 Then
                Dim oldID As Long = Source.OutputID And Project_Audio.IDMask
                Source.OutputID = utilGetNewID(oldID) + Project_Audio.SubgroupFlag
            End If
        Next

    End Sub

    Private Function utilGetNewID(OldID As Int64) As Int64
        ' Searches only the filled slots (indexes 0 to upper bound - 1) and throws when the old ID
        ' is absent.
        For i = 0 To Me.NewIDsArray.GetUpperBound(0) - 1
            If NewIDsArray(i).OldID = OldID Then
                Return NewIDsArray(i).NewID
            End If
        Next
        Throw New Exception("ID not found")
    End Function

    Private Function GetChannel(ID As Int64) As AudioChannel

        For Each Item In AudioChannelsList
            If Item.ID = ID Then Return Item
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Each saved channel becomes a new track whose ID is then overwritten with the saved ID.
    ''' Because of this, ChannelsOrder and the output IDs from the file match the project's
    ''' channels.
    ''' </summary>
    Public Function LoadDataToProject(Project As ProjectClass) As Boolean

        If Project Is Nothing Then Throw New Exception("Project is empty")

        'Create tracks
        '-------------
        For Each Source In Me.AudioChannelsList
            Dim Dest As Main.AudioChannel

            Dim TrackID As Int64 = Project.Edit.Track.AddNewAudioTrack()
            Dest = Project.AudioChannel(TrackID)

            'Insert the events
            '-----------------
            With Source
                Dest.ID = .ID
                Dest.ChannelName = .Name
                Dest.InputDeviceID = .InputID
                Dest.Pan = .Pan
                Dest.Trim = .Trim
                Dest.Volume = .Volume
                Dest.EventsColorRGB = .EventsColorRGB
                Dest.TitleColorIndex = .TitleColorIndex
                Dest.IsMusicChannel = .IsMusicChannel

                Dest.AudioEngineEvents.EventsList = .EventsList
            End With
        Next

        ' The project counter starts one past the last ID issued when the file was written.
        Project.SetIDCounter(Me.IDCounter + 1)

        'Reassign channel order
        Project.ChannelsOrder = Me.ChannelsOrder

        'Fix output devices and sync
        For Each Dest In Project.AudioChannels
            ' Channels not found in the file keep their current output device.
            Dim source = GetChannel(Dest.ID)

            'Fix output device
            If source IsNot Nothing Then Dest.OutputDeviceID = source.OutputID

            'Sync events:
            Dest.AudioEngineEvents.LockEventList()
            Dest.AudioEngineEvents.UnLockEventList()
        Next

        Return True
    End Function

#End Region

    ''' <summary>
    ''' Channel data stored as public fields, which XmlSerializer writes and reads directly.
    ''' </summary>
    Public Class AudioChannel

        Public ID As Int64

        Public Name As String

        Public OutputID As Int64
        Public InputID As Int64

        Public Pan, Trim, Volume As Double

        Public EventsColorRGB As Int32
        Public TitleColorIndex As Int32

        Public IsMusicChannel As Boolean

        Public EventsList As New List(Of WaveEventClass)

    End Class


End Class

End Namespace
