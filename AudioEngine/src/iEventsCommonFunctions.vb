''' <summary>
''' Declares a shared contract for event containers: lookup by ID, length queries, list locking and
''' selection handling.
''' </summary>
Public Interface iEventsCommonFunctions
    Function GetEvent(ByVal ID As Long) As Object
    ReadOnly Property ChannelLength As Double
    ReadOnly Property MaxEventLength As Double
    Sub LockEventList()
    Sub UnLockEventList()
    Function GetSelectedEventsIDs() As System.Collections.Generic.List(Of Long)
    Sub ClearSelection()
End Interface
