''' <summary>
''' Reports, for each automatable parameter, whether automation data exists and which colour draws
''' it; velocity is included, though only iMidiChannel declares a Velocity property.
''' </summary>
Public Interface iAutomation

    ReadOnly Property HasVolumeAutomation As Boolean
    ReadOnly Property HasTrimAutomation As Boolean
    ReadOnly Property HasPanAutomation As Boolean
    ReadOnly Property HasVelocityAutomation As Boolean
    ReadOnly Property VolumeColor As System.Drawing.Color
    ReadOnly Property TrimColor As System.Drawing.Color
    ReadOnly Property PanColor As System.Drawing.Color
    ReadOnly Property VelocityColor As System.Drawing.Color

End Interface
