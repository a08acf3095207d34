' Static lookups over the engine's shared input and output device lists, plus a small type pairing
' a channel ID with an enabled flag.
Imports System.Runtime.InteropServices
Imports GUIControls.Util

Public Class AE_Util

    ''' <summary>
    ''' Plain holder; the parameterless constructor leaves Enabled False and ChannelID 0.
    ''' </summary>
    Public Class ChannelStatusSnapshot

        Public Sub New()

        End Sub
        Public Sub New(ByVal Enabled As Boolean, ByVal ChannelID As Long)
            Me.Enabled = Enabled
            Me.ChannelID = ChannelID
        End Sub

        Public Enabled As Boolean
        Public ChannelID As Long

    End Class

    ''' <summary>
    ''' Return the ID of the first Audio Output device
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFirstOutputDevice_ID() As Long
        ' Returns 0 when no output exists.
        If AE.ASIOOutputs.Count > 0 Then Return AE.ASIOOutputs(0).ID
        Return 0
    End Function
    ''' <summary>
    ''' Return the ID of the first Audio Input device
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFirstInputDevice_ID() As Long
        If AE.ASIOInputs.Count > 0 Then Return AE.ASIOInputs(0).ID
        Return 0
    End Function

    ''' <summary>
    ''' Inputs are searched before outputs, so an ID present in both lists returns the input;
    ''' Nothing when neither matches.
    ''' </summary>
    Public Shared Function GetDeviceFromID(ByVal ID As Long) As DeviceID
        For Each Device As DeviceID In AE.ASIOInputs
            If Device.ID = ID Then
                Return Device
            End If
        Next

        For Each Device As DeviceID In AE.ASIOOutputs
            If Device.ID = ID Then
                Return Device
            End If
        Next
        Return Nothing
    End Function

End Class
