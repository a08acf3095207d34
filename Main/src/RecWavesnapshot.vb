' Exposes an AudioEngine channel snapshot as a WaveSnapshot, whose indexer doubles indices for
' mono, returns 0 out of range and scales samples down.
Imports AudioEngine


Public Class RecWavesnapshot
    Inherits WaveSnapshot

    Public SourceSnapshot As AudioEngine.AudioChannel.WaveSnapshot

    Public Sub New(ByVal SourceSnapshot As AudioEngine.AudioChannel.WaveSnapshot)
        Me.SourceSnapshot = SourceSnapshot
        RatioMS = SourceSnapshot.RatioMS
    End Sub

    Default Public Overrides ReadOnly Property SafeData(ByVal Index As Integer) As UShort
        Get
            ' For mono, index 5 reads source index 10.
            If Channels = 1 Then Index *= 2

            If Index < 0 Then
                Return 0
            ElseIf Index > SourceSnapshot.TotalData Then
                Return 0
            Else
                ' The combined factor is about 0.636, so a sample of 1000 returns 636.
                Return CUShort(SourceSnapshot.SnapshotData(Index) * 0.707 * 0.9)
            End If
        End Get
    End Property

End Class
