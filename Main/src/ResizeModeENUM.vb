''' <summary>
''' Which edge, if any, a resize acts on.
''' </summary>
Public Enum ResizeModeENUM
    None
    Left
    Right
End Enum
