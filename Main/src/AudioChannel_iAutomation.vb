Option Strict On

''' <summary>
''' Tells the channel strip which of an audio channel's properties are automated, and in which
''' colour, from the channel's Automation list.
''' </summary>
Public Class AudioChannel_iAutomation
    Implements GUIControls.iAutomation

    ''' <summary>
    ''' Every property reads Owner.Automation afresh on each call and nothing is cached, so the
    ''' answers follow any later change to the owner's list.
    ''' </summary>
    Private Owner As AudioChannel

    ''' <summary>
    ''' True if any curve of the given type exists.
    ''' </summary>
    Private Function pvHasAutomation(ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM) As Boolean
        ' The loop stops at the first curve of the requested type; an empty Automation list skips
        ' the loop and falls through to False.
        For Each a As AudioEngine.AutomationClass In Owner.Automation
            If a.AutomationType = AutomationType Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The first curve of the type gives the colour; with none, Color.Empty.
    ''' </summary>
    Private Function pvAutomationColor(ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM) As Drawing.Color
        ' When several curves share a type, only the first one's colour is ever returned; for
        ' example, a red Volume curve listed before a blue one gives red.
        For Each a As AudioEngine.AutomationClass In Owner.Automation
            If a.AutomationType = AutomationType Then Return a.Color
        Next
        ' Color.Empty is the "no curve" answer, matching pvHasAutomation returning False for the
        ' same type.
        Return Drawing.Color.Empty
    End Function

    ''' <summary>
    ''' Each Has property and its Color property pass the same enum value, so they answer about the
    ''' same curve; keep each pair in step if a type is added.
    ''' </summary>
    Public ReadOnly Property HasVolumeAutomation() As Boolean Implements GUIControls.iAutomation.HasVolumeAutomation
        Get
            Return pvHasAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Volume)
        End Get
    End Property

    Public ReadOnly Property HasTrimAutomation() As Boolean Implements GUIControls.iAutomation.HasTrimAutomation
        Get
            Return pvHasAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Trim)
        End Get
    End Property

    Public ReadOnly Property HasPanAutomation() As Boolean Implements GUIControls.iAutomation.HasPanAutomation
        Get
            Return pvHasAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Pan)
        End Get
    End Property

    ''' <summary>
    ''' Audio channels have no velocity.
    ''' </summary>
    Public ReadOnly Property HasVelocityAutomation() As Boolean Implements GUIControls.iAutomation.HasVelocityAutomation
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property VolumeColor() As System.Drawing.Color Implements GUIControls.iAutomation.VolumeColor
        Get
            Return pvAutomationColor(AudioEngine.AutomationClass.AutomationType_ENUM.Volume)
        End Get
    End Property

    Public ReadOnly Property TrimColor() As System.Drawing.Color Implements GUIControls.iAutomation.TrimColor
        Get
            Return pvAutomationColor(AudioEngine.AutomationClass.AutomationType_ENUM.Trim)
        End Get
    End Property

    Public ReadOnly Property PanColor() As System.Drawing.Color Implements GUIControls.iAutomation.PanColor
        Get
            Return pvAutomationColor(AudioEngine.AutomationClass.AutomationType_ENUM.Pan)
        End Get
    End Property

    Public ReadOnly Property VelocityColor() As System.Drawing.Color Implements GUIControls.iAutomation.VelocityColor
        Get
            ' This is fixed rather than scanned, matching HasVelocityAutomation, so any velocity
            ' curve in the list is ignored.
            Return Drawing.Color.Empty
        End Get
    End Property

    ''' <summary>
    ''' The owner is not checked here; a Nothing owner fails only when a property first reads
    ''' Owner.Automation.
    ''' </summary>
    Public Sub New(ByVal Owner As AudioChannel)
        Me.Owner = Owner
    End Sub
End Class
