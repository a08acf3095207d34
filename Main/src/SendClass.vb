' Holds one send to an aux channel, with its level, pan, pre-fader and mute settings. Sends sort
' by the aux channel's number, looked up through Project. Project is kept out of the XML, and the
' empty constructor is there for deserialization. Clone copies fields shallowly, so the copy
' shares Project.
Imports System.Xml.Serialization

Public Class SendClass
    Implements IComparable(Of SendClass)
    Implements ICloneable

    Public AuxID As Long
    Public Level As Double = 0
    Public Pan As Double = 0
    Public IsPreFader As Boolean = False
    Public Muted As Boolean = False

    <XmlIgnore()> Public Project As ProjectClass

    Public Sub New(ByVal Project As ProjectClass)
        Me.Project = Project
    End Sub

    Public Sub New()

    End Sub

    Public ReadOnly Property AuxChannelNumber() As Integer
        Get
            Return Project.AudioChannel(AuxID).ChannelNumber
        End Get
    End Property

    Public Function CompareTo(ByVal other As SendClass) As Integer _
        Implements IComparable(Of SendClass).CompareTo

        Return AuxChannelNumber - other.AuxChannelNumber

    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

End Class
