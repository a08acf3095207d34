Namespace iAudioChannelDefinitions
    ''' <summary>
    ''' One aux send of a channel. Level is in dB, Pan runs from -1 (left) to 1 (right). Lists of
    ''' these are sorted by AuxNumber; the strip works on clones, so its edits reach the channel only
    ''' through ChangeAuxSettings.
    ''' </summary>
    Public Class AuxDataClass
        Implements ICloneable, IComparable(Of AuxDataClass)

        Public ID As Object
        Public Name As String
        Public AuxNumber As Integer
        Public Level As Double
        Public Pan As Double
        Public Muted As Boolean
        Public isPreFader As Boolean

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function

        Public Function CompareTo(ByVal other As AuxDataClass) As Integer Implements System.IComparable(Of AuxDataClass).CompareTo
            Return Me.AuxNumber.CompareTo(other.AuxNumber)
        End Function
    End Class
End Namespace
