''' <summary>
''' Groups undo states under a title, channel ID, undo type and internal type ID. StallsEngine is
''' True when at least one state stalls the audio engine, and False when there are no states.
''' </summary>
Public Class UndoClass

    'Declarations
    '------------
    Public States As New List(Of UndoState.UndoState_ParentClass)

    'Basic type
    Public Title As String
    Public UndoType As UndoState.UndoStateTypeENUM
    Public InternalTypeID As Integer

    Public ChannelID As Int64

    Public Sub New(ByVal Title As String, ByVal ChannelID As Int64, ByVal UndoType As UndoState.UndoStateTypeENUM, ByVal TypeID As Integer)
        Me.Title = Title
        Me.UndoType = UndoType
        Me.ChannelID = ChannelID
        Me.InternalTypeID = TypeID
    End Sub

    Public ReadOnly Property StallsEngine() As Boolean
        Get
            For Each State In States
                If State.StallsAudioEngine Then Return True
            Next

            Return False
        End Get
    End Property

    Public Sub New()
    End Sub

End Class
