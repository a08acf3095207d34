' Lists the effect names offered to users and creates a new effect instance for a given name. With
' Option Compare Text the Select Case match ignores case, so "flanger" also yields an FxFlanger.
Option Compare Text
Namespace DrateRix
Public Class FxList

    Public Shared EffectNames() As String = {"Compressor", "Reverb", "Parametric EQ", "Graphic EQ", "Delay", "Saturation FX", "Chorus", "Noise Gate", "Flanger", "AmpSim FX", "BandTest"}

    ''' <summary>
    ''' Each known name builds a fresh effect with the given sample rate and clock, and an unknown
    ''' name returns Nothing, so callers must check the result. "Voice Removal" is accepted here
    ''' although EffectNames does not list it.
    ''' </summary>
    Public Shared Function GetNewFxObj(ByVal fxName As String, ByVal SampleRate As Integer, ByVal MidiClock As MidiClock) As VSTFx

        Select Case fxName
            Case "BandTest"
                Return New FxBandTest(SampleRate, MidiClock)
            Case "Chorus"
                Return New FxChorus(SampleRate, MidiClock)
            Case "Flanger"
                Return New FxFlanger(SampleRate, MidiClock)
            Case "Compressor"
                Return New FxCompressor(SampleRate, MidiClock)
            Case "Reverb"
                Return New FxReverb(SampleRate, MidiClock)
            Case "Parametric EQ"
                Return New FxParamEq(SampleRate, MidiClock)
            Case "Graphic EQ"
                Return New FxGraphicEq(SampleRate, MidiClock)
            Case "Delay"
                Return New FxDelay(SampleRate, MidiClock)
            Case "Voice Removal"
                Return New FxVoiceRemoval(SampleRate, MidiClock)
            Case "Saturation FX"
                Return New FxSaturation(SampleRate, MidiClock)
            Case "Noise Gate"
                Return New FxNoiseGate(SampleRate, MidiClock)
            Case "AmpSim FX"
                Return New FxAmpSim(SampleRate, MidiClock)

        End Select
        Return Nothing
    End Function


End Class
End Namespace
