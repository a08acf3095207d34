Imports AudioEngine
Imports GUIControls

''' <summary>
''' The strip of a MIDI channel: every note of SourceEvents (the channel's MidiEventsData) is a small
''' box, placed by beat and length across and by note number upward, between the lowest and the
''' highest note of the channel. The strip draws and hit-tests the notes itself.
''' </summary>
Public Class GFMidiTrackEventsCtrl
    Inherits GFTrackEventsCtrlParentClass

#Region "Declarations"
    ''' <summary>
    ''' Fill of the notes; the host picks it per MIDI channel.
    ''' </summary>
    Public EventBackBrush As Color = Color.LightGreen
    Public EventBorderColor As Color = Color.DarkGreen

    Private LowestNote As Integer
    Private HighestNote As Integer
#End Region

    Public Sub New(ByVal Project As ProjectClass)
        MyBase.New(Project)
        Name = "MidiTrackEvents"
    End Sub

    Private ReadOnly Property MidiEvents() As List(Of MidiEvent)
        Get
            Dim Events As MidiEventsData = TryCast(SourceEvents, MidiEventsData)
            If Events Is Nothing OrElse Events.MidiEvents Is Nothing Then Return New List(Of MidiEvent)
            Return Events.MidiEvents
        End Get
    End Property

    ''' <summary>
    ''' Notes are the note-on events; their Length is in beats.
    ''' </summary>
    Private Shared Function IsNote(ByVal Ev As MidiEvent) As Boolean
        Return Ev.IsNoteOnEvent
    End Function

    Public Overrides Sub UpdateEvents()
        AutomationEditor.Rect = Me.Rect
        LowestNote = 127
        HighestNote = 0
        For Each Ev As MidiEvent In MidiEvents
            If Not IsNote(Ev) Then Continue For
            LowestNote = Math.Min(LowestNote, Ev.Data(1))
            HighestNote = Math.Max(HighestNote, Ev.Data(1))
        Next
        If HighestNote < LowestNote Then LowestNote = 60 : HighestNote = 60
        Redraw()
    End Sub

    ''' <summary>
    ''' The note's box on the container, with the host's preview offsets applied to a selected note
    ''' (a note keeps at least 0.03 beats, as EditEventsClass does).
    ''' </summary>
    Private Function GetNoteRect(ByVal Ev As MidiEvent, ByVal ApplyPreview As Boolean) As Rectangle
        Dim StartBeatN As Double = Ev.BeatN
        Dim Length As Double = Ev.Length
        If ApplyPreview AndAlso Ev.Selected Then
            StartBeatN = Math.Max(0, StartBeatN + MoveHorizonal_AddBeats)
            If ResizeRight_AddBeats <> 0 Then Length = Math.Max(ConstantsAndTypes.MinEventSizeBEATS, Length + ResizeRight_AddBeats)
            If ResizeLeft_AddBeats <> 0 Then
                Dim NewStart As Double = Math.Min(Math.Max(0, StartBeatN + ResizeLeft_AddBeats), StartBeatN + Length - ConstantsAndTypes.MinEventSizeBEATS)
                Length -= NewStart - StartBeatN
                StartBeatN = NewStart
            End If
        End If

        Dim Rows As Integer = HighestNote - LowestNote + 1
        Dim RowHeight As Integer = Math.Max(2, (Rect.Height - 4) \ Rows)
        Dim X As Integer = BeatToPixel(StartBeatN)
        Dim Y As Integer = Rect.Bottom - 2 - (Ev.Data(1) - LowestNote + 1) * RowHeight
        Return New Rectangle(X, Math.Max(Rect.Y, Y), Math.Max(2, CInt(Length * PixelsPerBeat)), RowHeight)
    End Function

#Region "Parent members"
    Protected Overrides Function GetEventsList() As IList
        Dim Notes As New List(Of MidiEvent)
        For Each Ev As MidiEvent In MidiEvents
            If IsNote(Ev) Then Notes.Add(Ev)
        Next
        Return Notes
    End Function

    Protected Overrides Function GetEventID(ByVal Ev As Object) As Long
        Return CType(Ev, MidiEvent).ID
    End Function

    Protected Overrides Function GetEventSelected(ByVal Ev As Object) As Boolean
        Return CType(Ev, MidiEvent).Selected
    End Function

    Protected Overrides Sub SetEventSelected(ByVal Ev As Object, ByVal Value As Boolean)
        CType(Ev, MidiEvent).Selected = Value
    End Sub

    Protected Overrides Function GetEventContentRect(ByVal Ev As Object) As Rectangle
        Dim R As Rectangle = GetNoteRect(CType(Ev, MidiEvent), False)
        R.X = BeatToContentX(CType(Ev, MidiEvent).BeatN)
        Return R
    End Function

    ''' <summary>
    ''' The topmost note under the point (the last drawn).
    ''' </summary>
    Protected Overrides Function GetEventAt(ByVal X As Integer, ByVal Y As Integer) As Object
        Dim Notes As IList = GetEventsList()
        For I As Integer = Notes.Count - 1 To 0 Step -1
            If GetNoteRect(CType(Notes(I), MidiEvent), False).Contains(X, Y) Then Return Notes(I)
        Next
        Return Nothing
    End Function
#End Region

    Protected Overrides Sub PaintEvents(ByVal g As Graphics)
        Using NoteBrush As New SolidBrush(EventBackBrush), SelectedBrush As New SolidBrush(EventsColor), BorderPen As New Pen(EventBorderColor)
            For Each Ev As MidiEvent In GetEventsList()
                Dim R As Rectangle = GetNoteRect(Ev, True)
                If R.Right < Rect.X OrElse R.X > Rect.Right Then Continue For
                If Ev.Selected AndAlso MoveHorizonal_AddBeats <> 0 AndAlso Move_CopyMode Then
                    ' In copy mode the original stays where it is.
                    Dim Original As Rectangle = GetNoteRect(Ev, False)
                    g.FillRectangle(NoteBrush, Original)
                    g.DrawRectangle(BorderPen, Original)
                End If
                g.FillRectangle(If(Ev.Selected, SelectedBrush, NoteBrush), R)
                If Ev.Selected AndAlso Highlight_Selected Then
                    g.DrawRectangle(Pens.Black, R)
                Else
                    g.DrawRectangle(BorderPen, R)
                End If
            Next
        End Using
    End Sub

End Class
