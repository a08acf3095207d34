''' <summary>
''' Enumerates the three undo state kinds: AuxList, FxList and SignalSettings.
''' </summary>
Public Enum UndoStateTypeENUM
    AuxList
    FxList
    SignalSettings
End Enum
