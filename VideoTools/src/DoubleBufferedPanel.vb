''' <summary>
''' Panel that paints only in WM_PAINT through an off-screen buffer and repaints whenever it is
''' resized.
''' </summary>
Public Class DoubleBufferedPanel
    Inherits Panel

    Public Sub New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.UserPaint Or _
        ControlStyles.ResizeRedraw Or _
        ControlStyles.AllPaintingInWmPaint Or _
        ControlStyles.DoubleBuffer, True)
        Me.UpdateStyles()
    End Sub
End Class
