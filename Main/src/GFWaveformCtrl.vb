Imports AudioEngine
Imports GUIControls

''' <summary>
''' One audio event (clip) on a GFAudioTrackEventsCtrl: its waveform from the file's WaveSnapshot,
''' fades, gain and title. The strip creates one for each visible event in UpdateEvents; a press on
''' it goes back to the strip, which raises evStartMove, the resize events or, on the two handles at
''' the top, evStartFadeIn/evStartFadeOut with this control as the sender.
''' </summary>
Public Class GFWaveformCtrl
    Inherits GFControlClass

    ''' <summary>
    ''' Where a press on the event lands.
    ''' </summary>
    Public Enum HitZoneENUM
        None
        Body
        ResizeLeft
        ResizeRight
        FadeIn
        FadeOut
    End Enum

    ''' <summary>
    ''' The cursor shown over the events. The track editor sets the copy cursor here while events are
    ''' moved in copy mode.
    ''' </summary>
    Public Shared DefaultCursor As Cursor = Cursors.Default

#Region "Declarations"
    Public Owner As GFAudioTrackEventsCtrl
    Public WaveEvent As WaveEventClass
    Public EventID As Long

    ''' <summary>
    ''' The whole event on the container; Rect is only its part inside the strip.
    ''' </summary>
    Public FullRect As Rectangle
    Public StartMS As Double
    Public EndMS As Double
    Public FadeInPixels As Integer
    Public FadeOutPixels As Integer
    Public Gain As Double
    Public Title As String
    Public EventColor As Color = Color.DodgerBlue
    Public Snapshot As WaveSnapshot
    ''' <summary>
    ''' A drag preview: drawn, but it takes no mouse input.
    ''' </summary>
    Public IsPreview As Boolean

    Private wSelected As Boolean

    Private Shared HandleSize As Integer = GUIControls.DPI.ScaleX(8)
    Private Shared EdgeWidth As Integer = GUIControls.DPI.ScaleX(4)
    Private Shared TitleFont As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
#End Region

    Public Sub New()
        MyBase.New()
        Name = "Waveform"
        ManageDPI_Conditions = ManageDPI_ConditionsEnum.DontScaleCtrlRectEVER
    End Sub

    ''' <summary>
    ''' How the event is drawn. The event's own Selected is kept by the caller.
    ''' </summary>
    Public Property Selected() As Boolean
        Get
            Return wSelected
        End Get
        Set(ByVal value As Boolean)
            If wSelected = value Then Exit Property
            wSelected = value
            ' Only a control shown in a container has something to repaint.
            If ParentControl IsNot Nothing AndAlso Owner IsNot Nothing AndAlso Owner.ParentControl IsNot Nothing Then Redraw()
        End Set
    End Property

#Region "Hit testing"
    ''' <summary>
    ''' Container coordinates. The top band holds the two fade handles, at the end of the fade-in
    ''' and at the start of the fade-out; below it the outer few pixels resize the event; the rest
    ''' moves it. A left edge outside the strip cannot be grabbed.
    ''' </summary>
    Public Function HitTest(ByVal X As Integer, ByVal Y As Integer) As HitZoneENUM
        If Not Rect.Contains(X, Y) Then Return HitZoneENUM.None

        Dim Half As Integer = HandleSize \ 2
        If Y < FullRect.Y + HandleSize Then
            Dim FadeInX As Integer = FullRect.X + FadeInPixels
            Dim FadeOutX As Integer = FullRect.Right - FadeOutPixels
            If Math.Abs(X - FadeInX) <= Half Then Return HitZoneENUM.FadeIn
            If Math.Abs(X - FadeOutX) <= Half Then Return HitZoneENUM.FadeOut
        End If

        ' On a narrow event the edges shrink so the middle can still be grabbed.
        Dim Edge As Integer = Math.Min(EdgeWidth, FullRect.Width \ 4)
        If Owner Is Nothing OrElse FullRect.X >= Owner.Rect.X Then
            If X - FullRect.X < Edge Then Return HitZoneENUM.ResizeLeft
        End If
        If FullRect.Right - X <= Edge Then Return HitZoneENUM.ResizeRight

        Return HitZoneENUM.Body
    End Function
#End Region

#Region "Mouse"
    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Owner Is Nothing OrElse IsPreview Then Exit Sub
        Owner.Event_MouseDown(WaveEvent, HitTest(e.X, e.Y), e, Me)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim wContainer As GFControlContainer = FindContainer()
        If wContainer Is Nothing Then Exit Sub

        Dim NewCursor As Cursor = DefaultCursor
        If Owner IsNot Nothing AndAlso Owner.EventsEditable AndAlso Owner.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard Then
            Select Case HitTest(e.X, e.Y)
                Case HitZoneENUM.FadeIn, HitZoneENUM.FadeOut
                    NewCursor = Cursors.Hand
                Case HitZoneENUM.ResizeLeft, HitZoneENUM.ResizeRight
                    NewCursor = Cursors.SizeWE
            End Select
        End If
        If wContainer.Cursor IsNot NewCursor Then wContainer.Cursor = NewCursor
    End Sub

    Public Overrides Sub Handler_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wContainer As GFControlContainer = FindContainer()
        If wContainer IsNot Nothing Then wContainer.Cursor = DefaultCursor
    End Sub

    ''' <summary>
    ''' Reached only when the host did not take the release as the end of a drag, that is for a
    ''' click: the selection changes here.
    ''' </summary>
    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e Is Nothing OrElse Owner Is Nothing OrElse IsPreview Then Exit Sub
        If Owner.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
            Owner.Handler_MouseUp(sender, e)
        ElseIf e.Button = MouseButtons.Left Then
            Owner.Event_Click(WaveEvent)
        ElseIf e.Button = MouseButtons.Right Then
            Owner.Event_RightClick(WaveEvent, e)
        End If
    End Sub
#End Region

#Region "Painting"
    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        g.SetClip(Rect, Drawing2D.CombineMode.Replace)
        g.IntersectClip(e.ClipRectangle)

        Dim Alpha As Integer = If(IsPreview, 120, 255)
        Dim FillColor As Color
        Dim WaveColor As Color
        If wSelected Then
            FillColor = Color.FromArgb(Alpha, Util.MergeColors(EventColor, Color.White, 0.55))
            WaveColor = Color.FromArgb(Alpha, Util.ColorBrightness(EventColor, -80))
        Else
            FillColor = Color.FromArgb(Alpha, Util.MergeColors(EventColor, Color.White, 0.2))
            WaveColor = Color.FromArgb(Alpha, EventColor)
        End If

        Using FillBrush As New SolidBrush(FillColor)
            g.FillRectangle(FillBrush, FullRect)
        End Using

        If Snapshot IsNot Nothing Then
            Dim ClipX1 As Integer = Math.Max(Rect.X, e.ClipRectangle.X)
            Dim ClipX2 As Integer = Math.Min(Rect.Right, e.ClipRectangle.Right)
            Using WavePen As New Pen(WaveColor)
                DrawWave(g, Snapshot, FullRect, ClipX1, ClipX2, StartMS, EndMS, Math.Pow(10, Gain / 20), FadeInPixels, FadeOutPixels, WavePen)
            End Using
        End If

        ' Fade lines from the silent corner to the full-volume edge, with their handles on top.
        Using FadePen As New Pen(Color.FromArgb(Alpha, Color.DimGray))
            If FadeInPixels > 0 Then g.DrawLine(FadePen, FullRect.X, FullRect.Bottom, FullRect.X + FadeInPixels, FullRect.Y)
            If FadeOutPixels > 0 Then g.DrawLine(FadePen, FullRect.Right - FadeOutPixels, FullRect.Y, FullRect.Right, FullRect.Bottom)
        End Using
        If Not IsPreview AndAlso (Owner Is Nothing OrElse Owner.EventsEditable) Then
            Dim Half As Integer = HandleSize \ 2
            g.FillRectangle(Brushes.White, FullRect.X + FadeInPixels - Half, FullRect.Y, HandleSize, Half)
            g.DrawRectangle(Pens.DimGray, FullRect.X + FadeInPixels - Half, FullRect.Y, HandleSize, Half)
            g.FillRectangle(Brushes.White, FullRect.Right - FadeOutPixels - Half, FullRect.Y, HandleSize, Half)
            g.DrawRectangle(Pens.DimGray, FullRect.Right - FadeOutPixels - Half, FullRect.Y, HandleSize, Half)
        End If

        ' Title at the visible left edge, gain at the right.
        Dim TextX As Integer = Math.Max(FullRect.X, Rect.X) + HandleSize
        If Title <> "" Then g.DrawString(Title, TitleFont, Brushes.Black, TextX, FullRect.Y + 1)
        If Gain <> 0 Then
            Dim GainText As String = Format(Gain, "+0.0;-0.0") & " dB"
            Dim TextSize As SizeF = g.MeasureString(GainText, TitleFont)
            g.DrawString(GainText, TitleFont, Brushes.Black, Math.Min(FullRect.Right, Rect.Right) - TextSize.Width - HandleSize, FullRect.Y + 1)
        End If

        Dim Highlight As Boolean = wSelected AndAlso Owner IsNot Nothing AndAlso Owner.Highlight_Selected
        Using BorderPen As New Pen(If(Highlight, Color.Black, Util.ColorBrightness(EventColor, -60)), If(Highlight, 2, 1))
            g.DrawRectangle(BorderPen, FullRect.X, FullRect.Y, FullRect.Width - 1, FullRect.Height - 1)
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Draws the peaks of Snapshot between file times StartMS and EndMS spread over Body, one
    ''' vertical line per pixel column from X1 to X2, a band per channel. Values are scaled by
    ''' GainFactor and by the fade ramps at both ends.
    ''' </summary>
    Friend Shared Sub DrawWave(ByVal g As Graphics, ByVal Snapshot As WaveSnapshot, ByVal Body As Rectangle, ByVal X1 As Integer, ByVal X2 As Integer,
                               ByVal StartMS As Double, ByVal EndMS As Double, ByVal GainFactor As Double,
                               ByVal FadeInPixels As Integer, ByVal FadeOutPixels As Integer, ByVal WavePen As Pen)
        If Body.Width <= 0 OrElse Snapshot.RatioMS <= 0 Then Exit Sub
        Dim Chans As Integer = Util.FixBound(Snapshot.Channels, 1, 2)
        Dim MSPerPixel As Double = (EndMS - StartMS) / Body.Width
        Dim BandHeight As Integer = Body.Height \ Chans

        X1 = Math.Max(X1, Body.X)
        X2 = Math.Min(X2, Body.Right)
        For X As Integer = X1 To X2 - 1
            Dim MS1 As Double = StartMS + (X - Body.X) * MSPerPixel
            Dim S1 As Integer = CInt(Math.Floor(MS1 / Snapshot.RatioMS))
            Dim S2 As Integer = Math.Max(S1, CInt(Math.Floor((MS1 + MSPerPixel) / Snapshot.RatioMS)) - 1)
            Dim SStep As Integer = Math.Max(1, (S2 - S1) \ 32)

            Dim Factor As Double = GainFactor
            Dim FromLeft As Integer = X - Body.X
            Dim FromRight As Integer = Body.Right - X
            If FadeInPixels > 0 AndAlso FromLeft < FadeInPixels Then Factor *= FromLeft / FadeInPixels
            If FadeOutPixels > 0 AndAlso FromRight < FadeOutPixels Then Factor *= FromRight / FadeOutPixels

            For C As Integer = 0 To Chans - 1
                Dim Peak As Integer = 0
                For S As Integer = S1 To S2 Step SStep
                    Dim V As Integer = Snapshot(S * Chans + C)
                    If V > Peak Then Peak = V
                Next
                Dim Amp As Double = Math.Min(1.0, Peak / 65535.0 * Factor)
                Dim H As Integer = CInt(Amp * (BandHeight \ 2))
                If H > 0 Then
                    Dim Middle As Integer = Body.Y + C * BandHeight + BandHeight \ 2
                    g.DrawLine(WavePen, X, Middle - H, X, Middle + H)
                End If
            Next
        Next
    End Sub

    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        ' The strip hands over Rect in pixels.
    End Sub

    ''' <summary>
    ''' Keeps the whole-event rectangle with Rect when the strip moves.
    ''' </summary>
    Public Overrides Sub Handler_OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)
        FullRect.Offset(addX, addY)
    End Sub
#End Region

End Class
