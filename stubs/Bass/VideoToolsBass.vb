' Stand-in for bass.dll as VideoTools calls it, VideoTools.Bass.BassModule: each member hands the
' call to the stand-in AudioEngine.Bass.BassModule (BassModule.vb).
Namespace VideoTools.Bass

    Public Module BassModule

        ''' <summary>
        ''' Only freq and chans are carried, while the BASS library's BASS_CHANNELINFO also has
        ''' flags, channel type, original resolution, plugin, sample and file name.
        ''' </summary>
        Public Structure BASS_CHANNELINFO
            Public freq As Integer
            Public chans As Integer
        End Structure

        Public Function BASS_Init(ByVal device As Integer, ByVal freq As Integer, ByVal flags As Integer, ByVal win As IntPtr, ByVal clsid As Integer) As Integer
            Return Global.AudioEngine.Bass.BassModule.BASS_Init(device, freq, flags, win, clsid)
        End Function

        Public Function BASS_Free() As Integer
            Return Global.AudioEngine.Bass.BassModule.BASS_Free()
        End Function

        Public Function BASS_ErrorGetCode() As Integer
            Return Global.AudioEngine.Bass.BassModule.BASS_ErrorGetCode()
        End Function

        Public Function BASS_StreamCreateFile(ByVal mem As Boolean, ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As Integer) As Integer
            Return Global.AudioEngine.Bass.BassModule.BASS_StreamCreateFile(mem, file, offset, length, flags)
        End Function

        Public Function BASS_ChannelGetData(ByVal handle As Integer, ByVal buffer As Short(), ByVal length As Integer) As Integer
            Return Global.AudioEngine.Bass.BassModule.BASS_ChannelGetData(handle, buffer, length)
        End Function

        Public Function BASS_ChannelGetInfo(ByVal handle As Integer, ByRef info As BASS_CHANNELINFO) As Integer
            Dim i As Global.AudioEngine.Bass.BassModule.BASS_CHANNELINFO
            BASS_ChannelGetInfo = Global.AudioEngine.Bass.BassModule.BASS_ChannelGetInfo(handle, i)
            info.freq = i.freq
            info.chans = i.chans
        End Function

        Public Function BASS_ChannelGetLength(ByVal handle As Integer, ByVal mode As Integer) As Long
            Return Global.AudioEngine.Bass.BassModule.BASS_ChannelGetLength(handle, mode)
        End Function

        Public Function BASS_ChannelSetPosition(ByVal handle As Integer, ByVal pos As Long, ByVal mode As Integer) As Integer
            Return Global.AudioEngine.Bass.BassModule.BASS_ChannelSetPosition(handle, pos, mode)
        End Function

        Public Function BASS_ChannelBytes2Seconds(ByVal handle As Integer, ByVal pos As Long) As Double
            Return Global.AudioEngine.Bass.BassModule.BASS_ChannelBytes2Seconds(handle, pos)
        End Function

    End Module

End Namespace
