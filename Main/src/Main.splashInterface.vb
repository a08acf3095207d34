''' <summary>
''' Implementers show the status text passed to ChangeStatus.
''' </summary>
Public Interface splashInterface
    Sub ChangeStatus(ByVal NewStatus As String)
End Interface
