''' <summary>
''' Cursor whose Project_SetPosition skips the playing check and the clamp, passing PlayerChange
''' through unchanged.
''' </summary>
Public Class PlaybackCursorPROJECT : Inherits PlaybackCursor

    Public Sub Project_SetPosition(ByVal NewPos As Double, ByVal PlayerChange As Boolean)
        wPosition = NewPos
        RaiseEvent_PositionChanged(NewPos, PlayerChange)
    End Sub

    Public Sub New(ByVal wProject As ProjectClass)
        MyBase.New(wProject)
    End Sub

End Class
