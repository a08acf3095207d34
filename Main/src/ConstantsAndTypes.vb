Public Class ConstantsAndTypes
    Public Const MinEventSizeBEATS As Double = 0.03  'Width of markers in Knobs Editor
    ''' <summary>
    ''' Computed once when the class is first used, scaled for DPI.
    ''' </summary>
    Public Shared ReadOnly ResizeEventTolerancePixels As Integer = GUIControls.DPI.ScaleX(4)  'maximum distance in pixels for detecting resize event in Phrase pannel
End Class
