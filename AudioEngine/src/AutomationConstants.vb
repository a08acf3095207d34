''' <summary>
''' Lower and upper limits for volume, trim and aux send; trim's ±20 matches utilGetTrimFactor's dB
''' span.
''' </summary>
Public Class AutomationConstants
    Public Const MinVolume As Double = -90
    Public Const MaxVolume As Double = 6
    Public Const MinTrimLevel As Double = -20
    Public Const MaxTrimLevel As Double = 20

    Public Const MinAuxSend As Double = -42
    Public Const MaxAuxSend As Double = 6

End Class
