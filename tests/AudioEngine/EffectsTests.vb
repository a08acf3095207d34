Imports AudioEngine

''' <summary>
''' Each built-in effect, created by name as the program's effect list does and loaded through
''' VSTFx without any DLL, in the insert list of a channel that the engine pulls block by block.
''' </summary>
Public Class EffectsTests

    Private Const Block As Integer = 1024

    Private Shared Function NewFx(ByVal Name As String) As VSTFx
        Dim fx As VSTFx = DrateRix.FxList.GetNewFxObj(Name, Rate, New MidiClock(New Object))
        Assert.StartsWith("gf:", fx.Info.dllPath)
        Assert.True(fx.LoadVST(fx.Info.dllPath))
        Return fx
    End Function

    ''' <summary>
    ''' The left output of a channel playing Signal through Fx (none when Nothing). BeforeBlock,
    ''' when given, runs with each block's position before the block is pulled.
    ''' </summary>
    Private Shared Function Play(ByVal Fx As VSTFx, ByVal Signal As Func(Of Long, Single), ByVal Frames As Integer, Optional ByVal BeforeBlock As Action(Of Integer) = Nothing) As Single()
        Dim chn As New AudioEngine.AudioChannel(Rate)
        chn.PlugChannel(New SignalSource(Signal))
        If Fx IsNot Nothing Then chn.FXList.Add(Fx)
        Assert.True(chn.Init(0, Block, Rate, True), chn.ErrorString)
        Assert.True(chn.Start(), chn.ErrorString)
        Dim output(Frames - 1) As Single
        For pos As Integer = 0 To Frames - Block Step Block
            If BeforeBlock IsNot Nothing Then BeforeBlock(pos)
            chn.RequestData(pos, Block)
            Array.Copy(chn.Buffer, 0, output, pos, Block)
        Next
        Return output
    End Function

    ''' <summary>Peak level of the output's last 0.1 s, with the effect over that without it.</summary>
    Private Shared Function EndGain(ByVal Fx As VSTFx, ByVal Signal As Func(Of Long, Single)) As Double
        Dim frames As Integer = Block * 40
        Dim wet As Single() = Play(Fx, Signal, frames)
        Dim dry As Single() = Play(Nothing, Signal, frames)
        Dim peak As Func(Of Single(), Double) = Function(b) b.Skip(frames - 4410).Max(Function(v) Math.Abs(v))
        Return peak(wet) / peak(dry)
    End Function

    Private Shared Function Sine(ByVal Amplitude As Double, ByVal Hz As Double) As Func(Of Long, Single)
        Return Function(f) CSng(Amplitude * Math.Sin(2 * Math.PI * Hz * f / Rate))
    End Function

    <Fact>
    Public Sub Compressor_LowersALevelAboveItsThreshold_AndLeavesOneBelow()
        ' Threshold -16 dB, ratio 2 by default.
        Assert.InRange(EndGain(NewFx("Compressor"), Sine(0.8, 440)), 0.3, 0.8)
        Assert.InRange(EndGain(NewFx("Compressor"), Sine(0.05, 440)), 0.999, 1.001)
    End Sub

    <Fact>
    Public Sub NoiseGate_SilencesBelowItsThreshold_AndPassesAbove()
        ' Threshold -16 dB; the release is shortened so the gate closes within the signal.
        Dim gate As VSTFx = NewFx("Noise Gate")
        CType(gate, DrateRix.FxNoiseGate).Program_SetDeNormalizedParameter(1, 50)
        Assert.InRange(EndGain(gate, Sine(0.02, 440)), 0.0, 0.5)
        Assert.InRange(EndGain(NewFx("Noise Gate"), Sine(0.8, 440)), 0.999, 1.001)
    End Sub

    <Fact>
    Public Sub Delay_RepeatsTheSignalAfterItsTime()
        Dim delay As DrateRix.FxDelay = CType(NewFx("Delay"), DrateRix.FxDelay)
        delay.Program_SetDeNormalizedParameter(0, 100) ' left time, ms
        delay.Program_SetDeNormalizedParameter(1, 0)   ' no feedback
        delay.Program_SetDeNormalizedParameter(2, 0.5) ' mix
        Dim wet As Single() = Play(delay, Function(f) If(f = 0, 1.0F, 0.0F), Block * 9)
        Dim dry As Single() = Play(Nothing, Function(f) If(f = 0, 1.0F, 0.0F), Block * 9)
        ' Half the impulse stays in place, the other half comes back 100 ms (4410 samples) later.
        Assert.Equal(dry(0) * 0.5, wet(0), 4)
        Dim echoAt As Integer = Array.IndexOf(wet, wet.Skip(1).Max(), 1)
        Assert.Equal(4410, echoAt)
        Assert.Equal(dry(0) * 0.5, wet(echoAt), 4)
        Assert.Equal(0.0F, wet(echoAt * 2))
    End Sub

    <Fact>
    Public Sub Reverb_TailGoesOnAtTheNewMix_WhenTheMixMoves()
        Dim impulse As Func(Of Long, Single) = Function(f) If(f = 0, 1.0F, 0.0F)
        Dim steady As VSTFx = NewFx("Reverb")
        steady.Program_SetParameter(2, 0.5)
        Dim moved As VSTFx = NewFx("Reverb")
        moved.Program_SetParameter(2, 0.5)
        Dim wet As Single() = Play(steady, impulse, Block * 20)
        Dim wet2 As Single() = Play(moved, impulse, Block * 20, Sub(pos) If pos = Block * 4 Then moved.Program_SetParameter(2, 0.25))
        ' From the move on, the same tail comes out at half the level.
        Assert.True(wet.Skip(Block * 4).Max() > 0.01)
        For i As Integer = Block * 4 To wet.Length - 1
            Assert.Equal(wet(i) / 2, wet2(i), 5)
        Next
    End Sub

    <Fact>
    Public Sub Flanger_KeepsItsDelay_WhenItsSettingsAreLoadedBack()
        Dim flanger As DrateRix.FxFlanger = CType(NewFx("Flanger"), DrateRix.FxFlanger)
        flanger.Program_SetDeNormalizedParameter(1, 2.5) ' ms
        Dim file As String = Path.GetTempFileName()
        Try
            Assert.True(flanger.Program_SaveToFile(file))
            Dim loaded As DrateRix.FxFlanger = CType(NewFx("Flanger"), DrateRix.FxFlanger)
            Assert.True(loaded.Program_LoadFromFile(file))
            Assert.Equal(2.5, loaded.Program_GetDeNormalizedParamValue(1), 2)
            Assert.Equal(2.5, loaded.DelayMS, 2)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub ParametricEq_LiftsItsBand_AndNotFarFromIt()
        Dim eq As DrateRix.FxParamEq = CType(NewFx("Parametric EQ"), DrateRix.FxParamEq)
        eq.Program_SetDeNormalizedParameter(0, 1000) ' Hz
        eq.Program_SetDeNormalizedParameter(1, 1)    ' Q
        eq.Program_SetDeNormalizedParameter(2, 12)   ' dB
        Assert.InRange(EndGain(eq, Sine(0.05, 1000)), 3.5, 4.5)
        Dim eq2 As DrateRix.FxParamEq = CType(NewFx("Parametric EQ"), DrateRix.FxParamEq)
        eq2.Program_SetDeNormalizedParameter(0, 1000)
        eq2.Program_SetDeNormalizedParameter(1, 1)
        eq2.Program_SetDeNormalizedParameter(2, 12)
        Assert.InRange(EndGain(eq2, Sine(0.05, 60)), 0.9, 1.2)
    End Sub

    <Fact>
    Public Sub GraphicEq_LiftsItsBand_AtTheRateItPlaysAt()
        ' The band is set while the effect runs at twice the rate; the channel then plays at the
        ' usual one.
        Dim eq As DrateRix.FxGraphicEq = CType(NewFx("Graphic EQ"), DrateRix.FxGraphicEq)
        Assert.True(eq.Init(0, Block, Rate * 2, False))
        eq.Program_SetDeNormalizedParameter(7, 12) ' 1 kHz band, dB
        Assert.InRange(EndGain(eq, Sine(0.05, 1000)), 3.5, 4.5)
    End Sub

End Class
