Partial Public Class EditTrackClass : Inherits EditParentClass

    Sub New(ByVal wProject As ProjectClass)
        MyBase.New()
        Project = wProject
    End Sub

    ''' <summary>
    ''' Channels that are neither audio nor MIDI are left unchanged.
    ''' </summary>
    Public Sub SetTrackName(ByVal ChannelID As Long, ByVal NewName As String)
        Dim Channel = Project.Channel(ChannelID)
        If TypeOf Channel Is AudioChannel Then
            CType(Channel, AudioChannel).ChannelName = NewName
        ElseIf TypeOf Channel Is MidiChannel Then
            CType(Channel, MidiChannel).ChannelName = NewName
        End If
    End Sub

    ''' <summary>
    ''' Moves Main audio channels to the end of ChannelsOrder, keeping the relative order inside
    ''' both groups.
    ''' </summary>
    Public Sub PutMainsAtLast()
        Dim AudioChannelsID As New List(Of Long)
        Dim SomethingElseID As New List(Of Long)
        Dim Channel As Object
        Dim ChannelID As Int32
        For Each ChannelID In Project.ChannelsOrder
            Channel = Project.Channel(ChannelID)
            If TypeOf Channel Is AudioChannel Then
                If CType(Channel, AudioChannel).Type = AudioChannel.AudioChannelType.Main Then
                    AudioChannelsID.Add(ChannelID)
                Else
                    SomethingElseID.Add(ChannelID)
                End If
            Else
                SomethingElseID.Add(ChannelID)
            End If
        Next
        ' Both lists are filled before clearing, since the loop above reads ChannelsOrder.
        Project.ChannelsOrder.Clear()
        Project.ChannelsOrder.AddRange(SomethingElseID)
        Project.ChannelsOrder.AddRange(AudioChannelsID)
        Project.RaiseEvent_UpdateTracksView(Me)
    End Sub

    Public Function AddNewMusicTrack() As Long
        Dim ChannelID As Long = AddNewAudioTrack()
        ' The number is computed before IsMusicChannel is set to True on the new track.
        Project.AudioChannel(ChannelID).ChannelName = "Music " & GetAudioChannelNumber(AudioChannel.AudioChannelType.Input, True)
        Project.AudioChannel(ChannelID).IsMusicChannel = True
        Return ChannelID
    End Function

    ''' <summary>
    ''' Removes every effect while the channel is locked; returns False when the channel does not
    ''' exist.
    ''' </summary>
    Public Function RemoveTrackFX(ByVal ChannelID As Long) As Boolean

        Dim wChannel As AudioChannel = Project.AudioChannel(ChannelID)
        If wChannel Is Nothing Then Return False

        Dim engChannel As AudioEngine.AudioChannel = wChannel.AudioEngineChannel
        engChannel.LockChannel()

        ' Always takes index 0 because each removal shrinks the list.
        While engChannel.FXList.Count > 0
            Dim wFX As AudioEngine.VSTFx = engChannel.FXList(0)
            engChannel.FXList.Remove(wFX)
            wFX.Free(False)
        End While

        engChannel.UnlockChannel()

        wChannel.RaiseEvent_UpdateAllInserts()

    End Function

    ''' <summary>
    ''' Removes only the first effect whose ObjectID equals FxID.
    ''' </summary>
    Public Function RemoveTrackFX(ByVal ChannelID As Long, ByVal FxID As Long) As Boolean

        Dim wChannel As AudioChannel = Project.AudioChannel(ChannelID)
        If wChannel Is Nothing Then Return False

        Dim engChannel As AudioEngine.AudioChannel = wChannel.AudioEngineChannel
        engChannel.LockChannel()

        For Each Fx As AudioEngine.VSTFx In engChannel.FXList
            If Fx.ObjectID = FxID Then
                engChannel.FXList.Remove(Fx)
                Fx.Free(False)
                ' Leaving right after Remove stops enumeration of the list that was just changed.
                Exit For
            End If
        Next
        engChannel.UnlockChannel()

        wChannel.RaiseEvent_UpdateAllInserts()

    End Function

    ''' <summary>
    ''' One more than the number of audio channels matching both Type and IsMusicChannel; two
    ''' matches give 3.
    ''' </summary>
    Public Function GetAudioChannelNumber(ByVal Type As AudioChannel.AudioChannelType, ByVal IsMusicChannel As Boolean) As Integer
        Dim Count As Integer = 1
        For Each wAudioChannel As AudioChannel In Project.AudioChannels
            If wAudioChannel.Type = Type AndAlso wAudioChannel.IsMusicChannel = IsMusicChannel Then
                Count += 1
            End If
        Next
        Return Count
    End Function

    ''' <summary>
    ''' One more than the current MIDI channel count, so an empty project gives 1.
    ''' </summary>
    Public Function GetMidiChannelNumber() As Integer
        Return Project.MidiChannels.Count + 1
    End Function

End Class
