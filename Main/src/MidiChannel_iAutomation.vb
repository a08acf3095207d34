' Answers the GUI's iAutomation questions about a MIDI channel's automation lanes. Each Has
' property reports whether the owner channel has a lane of that type, and each Color property
' returns that lane's color. Both helpers scan Owner.Automation in order and use the first lane of
' the matching type, reading the list at call time. Trim is always reported absent, yet TrimColor
' still searches for a trim lane.
Option Strict On

Partial Public Class MidiChannel_iAutomation
    Implements GUIControls.iAutomation

    Private Owner As MidiChannel

    ''' <summary>
    ''' Linear scan; returns False when the owner has no lanes.
    ''' </summary>
    Private Function pvHasAutomation(ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM) As Boolean
        For Each a As AudioEngine.AutomationClass In Owner.Automation
            If a.AutomationType = AutomationType Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' When no lane matches, the function ends without a Return and so yields the default Color
    ''' value, which is Color.Empty.
    ''' </summary>
    Private Function pvAutomationColor(ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM) As Drawing.Color
        For Each a As AudioEngine.AutomationClass In Owner.Automation
            If a.AutomationType = AutomationType Then
                Return a.Color
            End If
        Next
    End Function


    Public ReadOnly Property HasVolumeAutomation() As Boolean Implements GUIControls.iAutomation.HasVolumeAutomation
        Get
            Return pvHasAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Volume)
        End Get
    End Property

    Public ReadOnly Property HasTrimAutomation() As Boolean Implements GUIControls.iAutomation.HasTrimAutomation
        Get
            ' Constant False, whatever lanes the owner has.
            Return False
        End Get
    End Property

    Public ReadOnly Property HasPanAutomation() As Boolean Implements GUIControls.iAutomation.HasPanAutomation
        Get
            Return pvHasAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Pan)
        End Get
    End Property

    Public ReadOnly Property TrimColor() As System.Drawing.Color Implements GUIControls.iAutomation.TrimColor
        Get
            Return pvAutomationColor(AudioEngine.AutomationClass.AutomationType_ENUM.Trim)
        End Get
    End Property

    Public ReadOnly Property VelocityColor() As System.Drawing.Color Implements GUIControls.iAutomation.VelocityColor
        Get
            Return pvAutomationColor(AudioEngine.AutomationClass.AutomationType_ENUM.Velocity)
        End Get
    End Property

    Public ReadOnly Property VolumeColor() As System.Drawing.Color Implements GUIControls.iAutomation.VolumeColor
        Get
            Return pvAutomationColor(AudioEngine.AutomationClass.AutomationType_ENUM.Volume)
        End Get
    End Property

    Public ReadOnly Property HasVelocityAutomation() As Boolean Implements GUIControls.iAutomation.HasVelocityAutomation
        Get
            Return pvHasAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Velocity)
        End Get
    End Property

    Public ReadOnly Property PanColor() As System.Drawing.Color Implements GUIControls.iAutomation.PanColor
        Get
            Return pvAutomationColor(AudioEngine.AutomationClass.AutomationType_ENUM.Pan)
        End Get
    End Property

    ''' <summary>
    ''' Owner must not be Nothing; every property dereferences it.
    ''' </summary>
    Public Sub New(ByVal Owner As MidiChannel)
        Me.Owner = Owner
    End Sub
End Class
