''' <summary>
''' The strip's list of inserts (effects), one row each in chain order. The box at the left of a row
''' switches the insert's bypass; dragging a row moves it in the list; a double click opens the
''' insert's window; a right click opens the insert's menu, or the work area menu below the rows.
''' </summary>
Public Class GFInsertPanel
    Inherits GFControlClass

    Public Class InsertObj
        Public Name As String
        Public ID As Object
        Public Bypass As Boolean

        Public Sub New(ByVal Name As String, ByVal ID As Object, ByVal Bypass As Boolean)
            Me.Name = Name
            Me.ID = ID
            Me.Bypass = Bypass
        End Sub
    End Class

    Public InsertList As New List(Of InsertObj)
    ''' <summary>
    ''' Height of one row.
    ''' </summary>
    Public InsertTotalHeight As Integer = 16
    ''' <summary>
    ''' Where the last button was released, for the menus the owner opens.
    ''' </summary>
    Public MouseUpX, MouseUpY As Integer
    Public Font As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)

    Public Event EffectBypassChanged(ByVal EffID As Object, ByVal Bypass As Boolean)
    Public Event EffectShowContextMenu(ByVal EffID As Object)
    Public Event EffectShowWindow(ByVal EffID As Object)
    Public Event ListOrderChanged()
    Public Event ShowWorkAreaContextMenu()

    Private BackgroundBrush As Brush
    Private DragIndex As Integer = -1
    Private DragMoved As Boolean

    Public Sub New()
        MyBase.New()
        Name = "InsertPanel"
    End Sub

    ''' <summary>
    ''' Rebuilds what depends on Rect's size; call it after changing Rect.
    ''' </summary>
    Public Sub Resize()
        BackgroundBrush = Nothing
        Redraw()
    End Sub

    ''' <summary>
    ''' Row under a Y position, or -1 below the last row.
    ''' </summary>
    Private Function GetRowIndex(ByVal Y As Integer) As Integer
        If InsertTotalHeight <= 0 OrElse Y < Rect.Y Then Return -1
        Dim Index As Integer = (Y - Rect.Y) \ InsertTotalHeight
        If Index >= InsertList.Count Then Return -1
        Return Index
    End Function

    Private Function GetBypassBox(ByVal Index As Integer) As Rectangle
        Return New Rectangle(Rect.X + 2, Rect.Y + Index * InsertTotalHeight + 2, InsertTotalHeight - 4, InsertTotalHeight - 4)
    End Function

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_DoubleClick(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
        Dim Index As Integer = GetRowIndex(Y)
        If Index < 0 OrElse GetBypassBox(Index).Contains(X, Y) Then Exit Sub
        RaiseEvent EffectShowWindow(InsertList(Index).ID)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        DragIndex = GetRowIndex(e.Y)
        DragMoved = False
        If DragIndex >= 0 Then HandlingMouseDown = True
    End Sub

    ''' <summary>
    ''' While a row is dragged it moves through the list to the row under the pointer.
    ''' </summary>
    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If DragIndex < 0 OrElse e.Button <> MouseButtons.Left Then Exit Sub
        Dim Target As Integer = UtilFunctions.FixBound((e.Y - Rect.Y) \ InsertTotalHeight, 0, InsertList.Count - 1)
        If Target = DragIndex Then Exit Sub
        Dim Item As InsertObj = InsertList(DragIndex)
        InsertList.RemoveAt(DragIndex)
        InsertList.Insert(Target, Item)
        DragIndex = Target
        DragMoved = True
        Redraw()
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The container passes Nothing when it loses the focus during a drag.
        If e Is Nothing Then DragIndex = -1 : DragMoved = False : Exit Sub
        MouseUpX = e.X
        MouseUpY = e.Y
        Dim Index As Integer = GetRowIndex(e.Y)
        If e.Button = MouseButtons.Right Then
            If Index >= 0 Then RaiseEvent EffectShowContextMenu(InsertList(Index).ID) Else RaiseEvent ShowWorkAreaContextMenu()
            Exit Sub
        End If

        ' A left release counts once, after a press on a row. Inside a strip the container hands
        ' the release to the pressed control and then again along the tree under the pointer.
        If e.Button <> MouseButtons.Left OrElse DragIndex < 0 Then Exit Sub
        Dim WasDragged As Boolean = DragMoved
        DragIndex = -1
        DragMoved = False
        If WasDragged Then
            RaiseEvent ListOrderChanged()
        ElseIf Index >= 0 AndAlso GetBypassBox(Index).Contains(e.X, e.Y) Then
            InsertList(Index).Bypass = Not InsertList(Index).Bypass
            Redraw()
            RaiseEvent EffectBypassChanged(InsertList(Index).ID, InsertList(Index).Bypass)
        End If
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        With e.Graphics
            If BackgroundBrush Is Nothing AndAlso Rect.Width > 0 AndAlso Rect.Height > 0 Then
                BackgroundBrush = New Drawing2D.LinearGradientBrush(Rect, Color.White, Color.Gainsboro, Drawing2D.LinearGradientMode.Vertical)
            End If
            If BackgroundBrush IsNot Nothing Then .FillRectangle(BackgroundBrush, Rect)
            For i As Integer = 0 To InsertList.Count - 1
                Dim Row As New Rectangle(Rect.X, Rect.Y + i * InsertTotalHeight, Rect.Width, InsertTotalHeight)
                If i = DragIndex AndAlso DragMoved Then .FillRectangle(Brushes.LightSteelBlue, Row)
                ' Lit box: the insert is active; empty box: bypassed.
                Dim Box As Rectangle = GetBypassBox(i)
                .FillRectangle(If(InsertList(i).Bypass, Brushes.DimGray, Brushes.LimeGreen), Box)
                .DrawRectangle(Pens.Black, Box)
                Dim TextRect As New RectangleF(Box.Right + 3, Row.Y, Row.Right - Box.Right - 4, Row.Height)
                Using sf As StringFormat = GFLabel.GetStringFormat(ContentAlignment.MiddleLeft)
                    .DrawString(InsertList(i).Name, Font, If(InsertList(i).Bypass, Brushes.Gray, Brushes.Black), TextRect, sf)
                End Using
                .DrawLine(Pens.Silver, Row.X, Row.Bottom - 1, Row.Right - 1, Row.Bottom - 1)
            Next
            .DrawRectangle(Pens.Gray, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        End With
        Return False
    End Function

    Public Overrides Sub Handler_OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)
        BackgroundBrush = Nothing
    End Sub

    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        Font = New Font(Font.FontFamily.Name, DPI.ScaleY(CInt(Font.Size)), Font.Style, GraphicsUnit.Pixel)
        If Not KeepPosition Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)
        InsertTotalHeight = DPI.ScaleY(InsertTotalHeight)
        BackgroundBrush = Nothing
    End Sub
End Class
