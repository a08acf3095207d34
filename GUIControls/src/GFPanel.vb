''' <summary>
''' A plain area that groups child controls and paints their background. Clicks that no child
''' takes are passed on through Click and MouseUp.
''' </summary>
Public Class GFPanel
    Inherits GFControlClass

    ''' <summary>
    ''' Setting BackBrush to Nothing skips the fill, so whatever was painted underneath stays
    ''' visible.
    ''' </summary>
    Public BackBrush As Brush = Brushes.Gainsboro
    Public BorderPen As Pen = Pens.Gray
    Public ShowBorder As Boolean = True

    Public Event Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    Public Event MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Public Sub New()
        MyBase.New()
        Name = "Panel"
    End Sub

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
        ' Me is passed instead of the incoming sender, so subscribers always receive the panel
        ' itself.
        RaiseEvent Click(Me, X, Y, Button)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The event is raised for every MouseUp the panel receives, whichever button is involved.
        RaiseEvent MouseUp(Me, e)
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        If BackBrush IsNot Nothing Then e.Graphics.FillRectangle(BackBrush, Rect)
        ' Drawing to Width - 1 and Height - 1 keeps the outline inside Rect, because DrawRectangle
        ' covers one pixel more than the size it is given.
        If ShowBorder Then e.Graphics.DrawRectangle(BorderPen, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        Return False
    End Function

    ''' <summary>
    ''' With KeepPosition True only the size is scaled; the children are still scaled with their
    ''' positions.
    ''' </summary>
    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        If Not KeepPosition Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)
        ' Children added before the panel itself was added are scaled with it.
        For Each ctrl In GetChildControls()
            ctrl.addControl_ScaleByDPI(False)
        Next
    End Sub
End Class
