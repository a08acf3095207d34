' Passes text messages between threads through a stack guarded by one lock; SetMessage pushes and
' GetMessage pops under that lock, so each message is read at most once.
Imports System.Collections

Public Class Util_ThreadMessage

    Dim ThreadLock As New Object
    Dim wStack As New Stack

    Public Enum MessageTypeEnum
        Normal
        MustRead
    End Enum

    Private Class MessageClass
        Public wMessageType As MessageTypeEnum
        Public wMessage As String

    End Class


    Public Sub SetMessage(ByVal Message As String, ByVal MessageType As MessageTypeEnum)
        Dim wMessage As MessageClass

        SyncLock ThreadLock
            wMessage = New MessageClass
            wMessage.wMessage = Message
            wMessage.wMessageType = MessageType

            wStack.Push(wMessage)
        End SyncLock
    End Sub

    Public Function GetMessage() As String
        Dim wMessage As MessageClass
        SyncLock ThreadLock

            ' Pops newest first, dropping Normal messages while older ones remain; e.g. after
            ' pushes N1, M1, N2 the next call drops N2 and returns M1, the following one returns
            ' N1.
            Do While wStack.Count > 0
                wMessage = DirectCast(wStack.Pop, MessageClass)

                If wMessage.wMessageType = MessageTypeEnum.Normal Then
                    If wStack.Count <> 0 Then Continue Do
                    Return wMessage.wMessage
                Else
                    Return wMessage.wMessage
                End If
            Loop

        End SyncLock

        Return ""
    End Function

End Class
