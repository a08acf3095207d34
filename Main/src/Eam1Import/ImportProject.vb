' Converts a loaded project of one format into a ProjectClass: every music channel and then every
' voice channel of the input becomes a new track with its name, pan, volume, voice removal, mute,
' effects and wave events. LoadProject drives the work through LoadChannel, which calls ConvertFX
' and then walks the channel's event list. ConvertFX reads each stored effect's XML and hands it
' to a routine chosen by its effect type. The shared ErrorStr is cleared at the start of each
' LoadProject call and collects the paths of audio files that could not be opened, so it is read
' after the call returns.
Namespace Eam1Import
Class ImportProject
    ''' <summary>
    ''' Holds one line per unreadable audio file, each preceded by a carriage return and line feed,
    ''' so a non-empty value starts with a line break.
    ''' </summary>
    Public Shared ErrorStr As String

    Public Shared Sub LoadProject(ByVal outProject As ProjectClass, ByVal inProject As ProjectFile_Class)
        ErrorStr = ""
        ' Music channels are converted before voice channels, so their tracks are created first.
        For t = 0 To inProject.Chn_GetMusicChannel_TotalN - 1
            Dim wChn As Channel_Class = inProject.Chn_GetMusicChannelObj_by_Index(t)
            LoadChannel(outProject, inProject, wChn)
        Next
        For t = 0 To inProject.Chn_GetVoiceChannel_TotalN - 1
            Dim wChn As Channel_Class = inProject.Chn_GetVoiceChannelObj_by_Index(t)
            LoadChannel(outProject, inProject, wChn)
        Next
    End Sub

    ''' <summary>
    ''' Converts a linear gain factor to decibels at 6 dB per doubling, as log base 2 times 6: a
    ''' factor of 2 gives 6, 1 gives 0 and 0.5 gives -6.
    ''' </summary>
    Private Shared Function Get_dB_from_Factor(ByVal Factor As Double) As Double
        Try
            Return Math.Log(Factor) / Math.Log(2) * 6
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Creates one track for the channel, copies its mix settings, converts its effects, then adds
    ''' a wave event for each of its events whose file can be opened.
    ''' </summary>
    Private Shared Sub LoadChannel(ByVal outProject As ProjectClass, ByVal inProject As ProjectFile_Class, ByVal wChn As Channel_Class)
        Dim AudioTrack As Long
        ' Music channels get a music track; every other channel mode gets an audio track.
        If wChn.ChannelMode = ChannelMode_Values.Music Then
            AudioTrack = outProject.Edit.Track.AddNewMusicTrack
        Else
            AudioTrack = outProject.Edit.Track.AddNewAudioTrack
        End If
        With outProject.AudioChannel(AudioTrack)
            .ChannelName = wChn.Title
            ' Pan, volume and voice removal are stored as percentages and are scaled to fractions;
            ' a volume of 50 becomes a factor of 0.5 and so -6 dB.
            .Pan = wChn.pan / 100
            .Volume = Get_dB_from_Factor(wChn.volume / 100)
            .VoiceRemoval = wChn.Voice_Removal / 100
            .Mute = wChn.Mute
        End With

        ' Effects are attached before any event is added to the track.
        ConvertFX(outProject, outProject.AudioChannel(AudioTrack), wChn)

        With outProject.AudioChannel(AudioTrack)
            ' The event list stays locked while events are added and is unlocked after the loop,
            ' so every event of the channel goes in under one lock.
            .AudioEngineEvents.LockEventList()
            ' *** Load Events ***
            With wChn.CDC
                Dim EV As Integer = .GetFirstEvent_ID
                ' Event IDs are walked from the first one through GetNextEvent_ID until it returns
                ' -1; an empty channel adds nothing.
                Do While EV > -1
                    Dim Track_Event As CDC_Event_Wave_Class
                    .GetEventOBJ(EV, Track_Event)
                    Dim tFilePath As String = inProject.FixAudioFilePath(Track_Event.FilePath)
                    Dim tAudioFileInfo As New AudioEngine.AudioFileInfo(tFilePath)
                    ' An event whose file cannot be read is skipped, and its path as stored in the
                    ' input project goes to ErrorStr.
                    If tAudioFileInfo.Valid Then
                        Dim tPosMS As Double
                        ' Data field 0 of the event gives its position in milliseconds, which is
                        ' passed on in seconds: 2500 becomes 2.5.
                        .GetEventData(EV, 0, tPosMS)
                        Dim AudioEvent As AudioEngine.WaveEventClass
                        AudioEvent = outProject.Edit.Events.AddAudioEvent(AudioTrack, tPosMS / 1000, tAudioFileInfo, True)
                        ' EndSampleMS is set here because the fade-out length below is computed
                        ' from it.
                        AudioEvent.StartSampleMS = Track_Event.StartMS
                        AudioEvent.EndSampleMS = Track_Event.EndMS
                        AudioEvent.Title = Track_Event.Title
                        ' A fade is converted only when its stored time is above zero. The fade-in
                        ' length is its end time in seconds, so 1500 ms gives 1.5.
                        If Track_Event.fadeIn_EndMS > 0 Then
                            AudioEvent.FadeIN_LengthBeats = Track_Event.fadeIn_EndMS / 1000
                        End If
                        If Track_Event.fadeOut_StartMS > 0 Then
                            ' The fade-out length runs from its start to the event end: with an
                            ' end of 10000 ms and a fade start of 8000 ms the length is 2.
                            AudioEvent.FadeOUT_LengthBeats = (AudioEvent.EndSampleMS - Track_Event.fadeOut_StartMS) / 1000
                        End If
                    Else
                        ErrorStr &= vbCrLf & Track_Event.FilePath
                    End If
                    EV = .GetNextEvent_ID(EV)
                Loop
            End With
            .AudioEngineEvents.UnLockEventList()
        End With

    End Sub
    ''' <summary>
    ''' Walks each effect of each chain in the channel's chain container in order and converts only
    ''' those whose stored XML has the master tag Fx_Data_Class, compared without case. The
    ''' lower-cased FxType picks the converter, and any other type is passed over.
    ''' </summary>
    Private Shared Sub ConvertFX(ByVal outProject As ProjectClass, ByVal outChn As AudioChannel, ByVal inChn As Channel_Class)
        Dim FXChain As FX_Chain_Class
        Dim FX As FX_Chain_Class.FxList_Struct
        Dim FxType As String
        For Each FXChain In inChn.FXChainContainerOBJ.FXChainList
            For Each FX In FXChain.FXList
                Dim xml As New UTIL_XMLRead
                xml.HasMasterTag = True
                xml.SetXMLString(FX.FXDataObj.wXMLString)
                If LCase(xml.MasterTag) <> LCase("Fx_Data_Class") Then Continue For
                xml.ReadElement("FxType", FxType, "")
                Select Case LCase(FxType)
                    Case "chorus" : FX_Convert_Chorus(outProject, outChn, xml)
                    Case "compressor" : FX_Convert_Compressor(outProject, outChn, xml)
                    Case "distortion" : FX_Convert_Distortion(outProject, outChn, xml)
                    Case "echo" : FX_Convert_Echo(outProject, outChn, xml)
                    Case "flanger" : FX_Convert_Flanger(outProject, outChn, xml)
                    Case "graphic eq" : FX_Convert_GraphicEQ(outProject, outChn, xml)
                    Case "parametric eq" : FX_Convert_ParametricEQ(outProject, outChn, xml)
                    Case "reverb" : FX_Convert_Reverb(outProject, outChn, xml)
                End Select
            Next
        Next
    End Sub
    ''' <summary>
    ''' Builds the reverb plugin from the stored mix in dB and reverb time in ms; when the plugin
    ''' cannot be loaded, nothing is added to the channel.
    ''' </summary>
    Private Shared Sub FX_Convert_Reverb(ByVal outProject As ProjectClass, ByVal outChn As AudioChannel, ByVal xml As UTIL_XMLRead)
        Dim finGain As Single
        Dim frevMix As Single 'dB
        Dim frevTime As Single 'ms
        Dim fHighFreqRTRatio As Single
        With xml
            .ReadElement("finGain", finGain, 0)
            .ReadElement("fReverbMix", frevMix, -10)
            .ReadElement("fReverbTime", frevTime, 1000)
            .ReadElement("fHighFreqRTRatio", fHighFreqRTRatio, 0.001)
        End With

        Dim VstName As String = "GF:Reverb"
        Dim GFFx As AudioEngine.DrateRix.FxReverb = VSTManager.GetVSTObj(VstName, AudioEngine.AE.SampleRate, outProject.AudioEngine.MidiClock)
        If GFFx.LoadVST(VstName) = False Then Exit Sub
        ' Reverb time turns from milliseconds to seconds, so the default 1000 gives 1.
        GFFx.Program_SetDeNormalizedParameter(0, frevTime / 1000) 'fDecayTime
        ' Mix in dB turns into a linear amplitude and is halved: the default -10 dB gives
        ' 10^(-0.5), about 0.316, and so about 0.158.
        GFFx.Program_SetDeNormalizedParameter(2, 0.5 * (10 ^ (frevMix / 20))) 'fLevel
        outChn.AddVstToChannel(GFFx, VstName, False)
    End Sub
    Private Shared Sub FX_Convert_Chorus(ByVal outProject As ProjectClass, ByVal outChn As AudioChannel, ByVal xml As UTIL_XMLRead)
        Dim fWetDryMix, fFrecuency, fDepth, fFeedback, fDelay As Single
        Dim fWaveform, fPhase As Integer
        With xml
            .ReadElement("fWetDryMix", fWetDryMix, 50)
            .ReadElement("fDepth", fDepth, 25)
            .ReadElement("fFeedback", fFeedback, 0)
            .ReadElement("fFrecuency", fFrecuency, 0)
            .ReadElement("fDelay", fDelay, 0)
            .ReadElement("fWaveform", fWaveform, 0)
            .ReadElement("fPhase", fPhase, 3)
        End With

        Dim VstName As String = "GF:Chorus"
        Dim GFFx As AudioEngine.DrateRix.FxChorus = VSTManager.GetVSTObj(VstName, AudioEngine.AE.SampleRate, outProject.AudioEngine.MidiClock)
        If GFFx.LoadVST(VstName) = False Then Exit Sub
        ' Frequency and delay pass through unchanged as parameters 0 and 1, and the mix percentage
        ' becomes a fraction, so the default 50 gives 0.5.
        GFFx.Program_SetDeNormalizedParameter(0, fFrecuency)
        GFFx.Program_SetDeNormalizedParameter(1, fDelay)
        GFFx.Program_SetDeNormalizedParameter(2, fWetDryMix / 100)
        outChn.AddVstToChannel(GFFx, VstName, False)
    End Sub
    Private Shared Sub FX_Convert_Flanger(ByVal outProject As ProjectClass, ByVal outChn As AudioChannel, ByVal xml As UTIL_XMLRead)
        Dim fWetDryMix, fFrecuency, fDepth, fFeedback, fDelay As Single
        Dim fWaveform, fPhase As Integer
        With xml
            .ReadElement("fWetDryMix", fWetDryMix, 50)
            .ReadElement("fDepth", fDepth, 25)
            .ReadElement("fFeedback", fFeedback, 0)
            .ReadElement("fFrecuency", fFrecuency, 0)
            .ReadElement("fDelay", fDelay, 0)
            .ReadElement("fWaveform", fWaveform, 0)
            .ReadElement("fPhase", fPhase, 2)
        End With

        Dim VstName As String = "GF:Flanger"
        Dim GFFx As AudioEngine.DrateRix.FxFlanger = VSTManager.GetVSTObj(VstName, AudioEngine.AE.SampleRate, outProject.AudioEngine.MidiClock)
        If GFFx.LoadVST(VstName) = False Then Exit Sub
        GFFx.Program_SetDeNormalizedParameter(0, fFrecuency)
        GFFx.Program_SetDeNormalizedParameter(1, fDelay)
        ' The mix percentage becomes a fraction before FixBound with bounds 0 and 1, so the default
        ' 50 gives 0.5.
        GFFx.Program_SetDeNormalizedParameter(2, FixBound(fWetDryMix / 100, 0, 1))
        outChn.AddVstToChannel(GFFx, VstName, False)
    End Sub
    Private Shared Sub FX_Convert_Compressor(ByVal outProject As ProjectClass, ByVal outChn As AudioChannel, ByVal xml As UTIL_XMLRead)
        Dim fGain, fAttack, fRelease, fThreshold, fRatio, fPreDelay As Single
        With xml
            .ReadElement("fGain", fGain, 0)
            .ReadElement("fAttack", fAttack, 0.2)
            .ReadElement("fRelease", fRelease, 50)
            .ReadElement("fThreshold", fThreshold, -10)
            .ReadElement("fRatio", fRatio, 4)
            .ReadElement("fPreDelay", fPreDelay, 0)
        End With

        Dim VstName As String = "GF:Compressor"
        Dim GFFx As AudioEngine.DrateRix.FxCompressor = VSTManager.GetVSTObj(VstName, AudioEngine.AE.SampleRate, outProject.AudioEngine.MidiClock)
        If GFFx.LoadVST(VstName) = False Then Exit Sub
        ' Attack, release, ratio, threshold and gain go to parameters 0 to 4 as stored, without
        ' scaling.
        GFFx.Program_SetDeNormalizedParameter(0, fAttack)
        GFFx.Program_SetDeNormalizedParameter(1, fRelease)
        GFFx.Program_SetDeNormalizedParameter(2, fRatio)
        GFFx.Program_SetDeNormalizedParameter(3, fThreshold)
        GFFx.Program_SetDeNormalizedParameter(4, fGain)
        outChn.AddVstToChannel(GFFx, VstName, False)
    End Sub
    Private Shared Sub FX_Convert_Distortion(ByVal outProject As ProjectClass, ByVal outChn As AudioChannel, ByVal xml As UTIL_XMLRead)
        Dim fGain, fPostEQBandwidth, fEdge, fPostEQCenterFrecuency As Single
        With xml
            .ReadElement("fGain", fGain, 0)
            .ReadElement("fEdge", fEdge, 50)
            .ReadElement("fPostEQCenterFrecuency", fPostEQCenterFrecuency, 4000)
            .ReadElement("fPostEQBandwidth", fPostEQBandwidth, 1000)
        End With

    End Sub
    Private Shared Sub FX_Convert_Echo(ByVal outProject As ProjectClass, ByVal outChn As AudioChannel, ByVal xml As UTIL_XMLRead)

        Dim fWetDryMix, fPanDelay, fFeedback As Single
        Dim fLeftDelay, fRightDelay As Single
        With xml
            .ReadElement("fWetDryMix", fWetDryMix, 50)
            .ReadElement("fFeedback", fFeedback, 0)
            .ReadElement("fLeftDelay", fLeftDelay, 350)
            .ReadElement("fRightDelay", fRightDelay, 350)
            .ReadElement("lPanDelay", fPanDelay, 0)
        End With

        Dim VstName As String = "GF:Delay"
        Dim GFFx As AudioEngine.DrateRix.FxDelay = VSTManager.GetVSTObj(VstName, AudioEngine.AE.SampleRate, outProject.AudioEngine.MidiClock)
        If GFFx.LoadVST(VstName) = False Then Exit Sub
        ' Left and right delays keep their own values while feedback and mix are shared by both
        ' sides, each scaled from percent to a fraction; a feedback of 40 gives 0.4 on both.
        GFFx.Program_SetDeNormalizedParameter(0, fLeftDelay) ' InDL - integer, 10-2000
        GFFx.Program_SetDeNormalizedParameter(1, fFeedback / 100) ' InFb - float %, 0-1, eg 0.5=50%
        GFFx.Program_SetDeNormalizedParameter(2, fWetDryMix / 100) ' InMixL - float, 0-1, eg 0.5=-3dB
        GFFx.Program_SetDeNormalizedParameter(3, fRightDelay) ' InDR - integer, 10-2000
        GFFx.Program_SetDeNormalizedParameter(4, fFeedback / 100) ' InFbR - float %, 0-1, eg 0.5=50%
        GFFx.Program_SetDeNormalizedParameter(5, fWetDryMix / 100) ' InMixR - float, 0-1, eg 0.5=-3dB
        GFFx.Program_SetDeNormalizedParameter(6, 0) ' Link - integer, 0=no, 1=yes
        outChn.AddVstToChannel(GFFx, VstName, False)
    End Sub
    Private Shared Sub FX_Convert_GraphicEQ(ByVal outProject As ProjectClass, ByVal outChn As AudioChannel, ByVal xml As UTIL_XMLRead)
        Dim freq1, freq2, freq3, freq4, freq5, freq6, freq7, freq8 As Single
        With xml
            .ReadElement("freq1", freq1, 0)
            .ReadElement("freq2", freq2, 0)
            .ReadElement("freq3", freq3, 0)
            .ReadElement("freq4", freq4, 0)
            .ReadElement("freq5", freq5, 0)
            .ReadElement("freq6", freq6, 0)
            .ReadElement("freq7", freq7, 0)
            .ReadElement("freq8", freq8, 0)
        End With

        Dim VstName As String = "GF:Graphic EQ"
        Dim GFFx As AudioEngine.DrateRix.FxGraphicEq = VSTManager.GetVSTObj(VstName, AudioEngine.AE.SampleRate, outProject.AudioEngine.MidiClock)
        If GFFx.LoadVST(VstName) = False Then Exit Sub
        ' Width and mode are set to 0 through their named parameters before the band values are
        ' written by index.
        GFFx.Program_SetParameter(AudioEngine.DrateRix.FxGraphicEq.FxGraphicEQParameters.fWidth_Param, 0)
        GFFx.Program_SetParameter(AudioEngine.DrateRix.FxGraphicEq.FxGraphicEQParameters.mMode_Param, 0)
        GFFx.Program_SetDeNormalizedParameter(2, 0)
        ' Parameters 3 to 7 blend the first three stored bands by fixed weights, and parameters 8
        ' to 11 take bands 4 to 7 as they are. With freq1 at 10 and freq2 at 5, parameter 4 gets
        ' 10*0.2 + 5*0.6 = 5.
        GFFx.Program_SetDeNormalizedParameter(3, (freq1 * 0.8))
        GFFx.Program_SetDeNormalizedParameter(4, (freq1 * 0.2) + (freq2 * 0.6))
        GFFx.Program_SetDeNormalizedParameter(5, freq2 * 0.9)
        GFFx.Program_SetDeNormalizedParameter(6, (freq2 * 0.1) + (freq3 * 0.8))
        GFFx.Program_SetDeNormalizedParameter(7, (freq3 * 0.2))
        GFFx.Program_SetDeNormalizedParameter(8, freq4)
        GFFx.Program_SetDeNormalizedParameter(9, freq5)
        GFFx.Program_SetDeNormalizedParameter(10, freq6)
        GFFx.Program_SetDeNormalizedParameter(11, freq7)
        outChn.AddVstToChannel(GFFx, VstName, False)

    End Sub
    Private Shared Sub FX_Convert_ParametricEQ(ByVal outProject As ProjectClass, ByVal outChn As AudioChannel, ByVal xml As UTIL_XMLRead)
        Dim fBandwidth, fCenter, fGain As Single
        With xml
            .ReadElement("fCenter", fCenter, 1000)
            .ReadElement("fBandwidth", fBandwidth, 12)
            .ReadElement("fGain", fGain, 3)
        End With

    End Sub


End Class

End Namespace
