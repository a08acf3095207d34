Namespace iAudioChannelDefinitions
    ''' <summary>
    ''' One insert (effect) of a channel as the strip shows it. Lists of these are sorted by
    ''' InsertNumber, which is the insert's place in the effect chain.
    ''' </summary>
    Public Class InsertDataClass
        Implements IComparable(Of InsertDataClass)

        Public ID As Object
        Public Name As String
        Public InsertNumber As Integer
        Public Bypass As Boolean

        Public Function CompareTo(ByVal other As InsertDataClass) As Integer Implements System.IComparable(Of InsertDataClass).CompareTo
            Return Me.InsertNumber.CompareTo(other.InsertNumber)
        End Function
    End Class
End Namespace
