Imports AudioEngine
Imports GUIControls

''' <summary>
''' The strip of an audio channel. Each visible WaveEventClass of SourceEvents (the channel's
''' AudioEventsData) becomes a GFWaveformCtrl child, placed by beat and drawn from its file's
''' WaveSnapshot. While recording, the takes in recordingEvents are drawn on top from the
''' engine's live snapshot.
''' </summary>
Public Class GFAudioTrackEventsCtrl
    Inherits GFTrackEventsCtrlParentClass

    ''' <summary>
    ''' A take being recorded on the channel: it starts at StartBeatN and grows with the engine's
    ''' recording snapshot (one pair of values per RatioMS milliseconds).
    ''' </summary>
    Public Class RecordingEvent
        ''' <summary>
        ''' Punch-in takes replace what lies under them, overlap takes are drawn over it.
        ''' </summary>
        Public PunchInMode As Boolean
        Public EngineSnapshot As AudioEngine.AudioChannel.WaveSnapshot
        Public WaveSnapshot As WaveSnapshot
        Public StartBeatN As Double
        Public Project As ProjectClass
        Public RecordingNumber As Integer

        ''' <summary>
        ''' The recorded length: the snapshot holds two values per slot of RatioMS milliseconds, so
        ''' 400 values at 5 ms give 1000 ms.
        ''' </summary>
        Public ReadOnly Property LengthMS() As Double
            Get
                If EngineSnapshot Is Nothing Then Return 0
                Return (EngineSnapshot.TotalData \ 2) * EngineSnapshot.RatioMS
            End Get
        End Property

        Public Function GetEndBeatN() As Double
            If Project Is Nothing Then Return StartBeatN
            Dim Clock As MidiClock = Project.AudioEngine.MidiClock
            Dim StartSample As Long = Clock.GetSample_From_BeatN(StartBeatN, 0)
            Return Clock.GetBeatN_From_Sample(StartSample + CLng(LengthMS * AE.SampleRate / 1000), 0)
        End Function
    End Class

#Region "Declarations"
    ''' <summary>
    ''' The takes of the current recording; the host adds one per start and clears them on stop.
    ''' </summary>
    Public recordingEvents As New List(Of RecordingEvent)

    ''' <summary>
    ''' Events of other tracks previewed on this one while the host moves events vertically, and
    ''' the number of tracks they move by.
    ''' </summary>
    Public MoveVertical_ExtraEvents As New List(Of WaveEventClass)
    Public MoveVertical_AddValue As Integer

    Private Snapshots As New Dictionary(Of String, WaveSnapshot)(StringComparer.OrdinalIgnoreCase)
    Private RecordingBrush As New SolidBrush(Color.FromArgb(255, 255, 225, 225))
    Private RecordingOverlapBrush As New SolidBrush(Color.FromArgb(110, 255, 160, 160))
    Private RecordingPen As New Pen(Color.DarkRed)
    Private CaptionFont As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
#End Region

    Public Sub New(ByVal Project As ProjectClass)
        MyBase.New(Project)
        Name = "AudioTrackEvents"
    End Sub

    Private ReadOnly Property AudioEvents() As AudioEventsData
        Get
            Return TryCast(SourceEvents, AudioEventsData)
        End Get
    End Property

    Private ReadOnly Property Clock() As MidiClock
        Get
            If AudioEvents IsNot Nothing AndAlso AudioEvents.MidiClock IsNot Nothing Then Return AudioEvents.MidiClock
            Return wProject.AudioEngine.MidiClock
        End Get
    End Property

#Region "Events shown"
    ''' <summary>
    ''' Where an event is drawn, with the host's preview offsets applied to a selected event.
    ''' </summary>
    Friend Structure EventView
        Public StartBeatN As Double
        Public EndBeatN As Double
        Public StartMS As Double
        Public EndMS As Double
        Public FadeInBeats As Double
        Public FadeOutBeats As Double
    End Structure

    ''' <summary>
    ''' Moves and resizes follow EditEventsClass: the start never goes before beat 0, an event keeps
    ''' at least 0.03 beats, a left resize shifts the file start with it so the audio stays in place,
    ''' and fades fit in the length, the one being dragged winning.
    ''' </summary>
    Friend Function GetEventView(ByVal Ev As WaveEventClass, ByVal ApplyPreview As Boolean) As EventView
        Dim V As New EventView
        V.StartBeatN = Ev.BeatPos
        V.EndBeatN = Ev.GetEndBeatN(Clock, 0)
        V.StartMS = Ev.StartSampleMS
        V.EndMS = Ev.EndSampleMS
        V.FadeInBeats = Ev.FadeIN_LengthBeats
        V.FadeOutBeats = Ev.FadeOUT_LengthBeats

        If Not (ApplyPreview AndAlso Ev.Selected) Then Return V

        Dim MSPerBeat As Double = 0
        If V.EndBeatN > V.StartBeatN Then MSPerBeat = (V.EndMS - V.StartMS) / (V.EndBeatN - V.StartBeatN)

        If MoveHorizonal_AddBeats <> 0 Then
            Dim Shift As Double = Math.Max(MoveHorizonal_AddBeats, -V.StartBeatN)
            V.StartBeatN += Shift
            V.EndBeatN += Shift
        End If

        If ResizeLeft_AddBeats <> 0 Then
            Dim NewStart As Double = Math.Max(0, V.StartBeatN + ResizeLeft_AddBeats)
            If V.EndBeatN - NewStart < ConstantsAndTypes.MinEventSizeBEATS Then NewStart = V.EndBeatN - ConstantsAndTypes.MinEventSizeBEATS
            V.StartMS += (NewStart - V.StartBeatN) * MSPerBeat
            V.StartBeatN = NewStart
        End If

        If ResizeRight_AddBeats <> 0 Then
            Dim NewEnd As Double = Math.Max(V.EndBeatN + ResizeRight_AddBeats, V.StartBeatN + ConstantsAndTypes.MinEventSizeBEATS)
            V.EndMS += (NewEnd - V.EndBeatN) * MSPerBeat
            V.EndBeatN = NewEnd
        End If

        Dim Length As Double = V.EndBeatN - V.StartBeatN
        If FadeIn_AddBeats <> 0 Then
            V.FadeInBeats = Util.FixBound(V.FadeInBeats + FadeIn_AddBeats, 0, Length)
            If V.FadeInBeats + V.FadeOutBeats > Length Then V.FadeOutBeats = Length - V.FadeInBeats
        End If
        If FadeOut_AddBeats <> 0 Then
            V.FadeOutBeats = Util.FixBound(V.FadeOutBeats + FadeOut_AddBeats, 0, Length)
            If V.FadeInBeats + V.FadeOutBeats > Length Then V.FadeInBeats = Length - V.FadeOutBeats
        End If
        ' A resize can leave the fades longer than the event.
        V.FadeInBeats = Util.FixBound(V.FadeInBeats, 0, Length)
        V.FadeOutBeats = Util.FixBound(V.FadeOutBeats, 0, Length - V.FadeInBeats)

        Return V
    End Function

    Public Overrides Sub UpdateEvents()
        RemoveAllControls()
        AutomationEditor.Rect = Me.Rect

        Dim Events As AudioEventsData = AudioEvents
        If Events Is Nothing Then Exit Sub

        ' While events leave this track vertically (and are not copied) they are shown faded.
        Dim Leaving As Boolean = MoveVertical_AddValue <> 0 AndAlso Not Move_CopyMode
        Dim Moving As Boolean = MoveHorizonal_AddBeats <> 0

        For Each Ev As WaveEventClass In Events.EventsList
            If Ev.Selected AndAlso Moving AndAlso Move_CopyMode Then
                ' In copy mode the original stays where it is.
                AddWaveform(Ev, GetEventView(Ev, False), False, True)
            End If
            AddWaveform(Ev, GetEventView(Ev, True), Ev.Selected, Ev.Selected AndAlso Leaving)
        Next

        For Each Ev As WaveEventClass In MoveVertical_ExtraEvents
            AddWaveform(Ev, GetEventView(Ev, False), True, True)
        Next
    End Sub

    Private Sub AddWaveform(ByVal Ev As WaveEventClass, ByVal View As EventView, ByVal Selected As Boolean, ByVal IsPreview As Boolean)
        Dim X1 As Integer = BeatToPixel(View.StartBeatN)
        Dim X2 As Integer = Math.Max(X1 + 1, BeatToPixel(View.EndBeatN))
        If X2 < Rect.X OrElse X1 > Rect.Right Then Exit Sub

        Dim Full As New Rectangle(X1, Rect.Y + 1, X2 - X1, Math.Max(1, Rect.Height - 3))
        Dim Shown As Rectangle = Rectangle.Intersect(Full, Rect)
        If Shown.Width <= 0 OrElse Shown.Height <= 0 Then Exit Sub

        Dim Ctrl As New GFWaveformCtrl
        With Ctrl
            .Owner = Me
            .WaveEvent = Ev
            .EventID = Ev.ID
            .FullRect = Full
            .StartMS = View.StartMS
            .EndMS = View.EndMS
            .FadeInPixels = CInt(View.FadeInBeats * PixelsPerBeat)
            .FadeOutPixels = CInt(View.FadeOutBeats * PixelsPerBeat)
            .Gain = Ev.Gain
            .Title = Ev.Title
            .EventColor = EventsColor
            .Selected = Selected
            .IsPreview = IsPreview
            .Enabled = Not IsPreview
            .zOrder = If(IsPreview, 2, If(Selected, 1, 0))
            .Snapshot = GetSnapshot(Ev.FilePath)
            ' AddControl takes the child's Rect relative to the strip.
            Shown.Offset(-Rect.X, -Rect.Y)
            .Rect = Shown
        End With
        AddControl(Ctrl)
    End Sub

    ''' <summary>
    ''' The file's snapshot from the project's cache, looked up once per file. A missing file has
    ''' none, and the event is drawn without a waveform.
    ''' </summary>
    Friend Function GetSnapshot(ByVal FilePath As String) As WaveSnapshot
        If String.IsNullOrEmpty(FilePath) OrElse wProject Is Nothing Then Return Nothing
        Dim Result As WaveSnapshot = Nothing
        If Snapshots.TryGetValue(FilePath, Result) Then Return Result
        If Not IO.File.Exists(FilePath) Then Return Nothing

        Result = wProject.Util_GetWaveFormSnapshot(FilePath)
        Snapshots(FilePath) = Result
        Return Result
    End Function
#End Region

#Region "Parent members"
    Protected Overrides Function GetEventsList() As IList
        If AudioEvents Is Nothing Then Return New List(Of WaveEventClass)
        Return AudioEvents.EventsList
    End Function

    Protected Overrides Function GetEventID(ByVal Ev As Object) As Long
        Return CType(Ev, WaveEventClass).ID
    End Function

    Protected Overrides Function GetEventSelected(ByVal Ev As Object) As Boolean
        Return CType(Ev, WaveEventClass).Selected
    End Function

    Protected Overrides Sub SetEventSelected(ByVal Ev As Object, ByVal Value As Boolean)
        CType(Ev, WaveEventClass).Selected = Value
    End Sub

    Protected Overrides Function GetEventContentRect(ByVal Ev As Object) As Rectangle
        Dim wEv As WaveEventClass = CType(Ev, WaveEventClass)
        Dim X1 As Integer = BeatToContentX(wEv.BeatPos)
        Dim X2 As Integer = BeatToContentX(wEv.GetEndBeatN(Clock, 0))
        Return New Rectangle(X1, Rect.Y, Math.Max(1, X2 - X1), Rect.Height)
    End Function

    ''' <summary>
    ''' The waveform children take the mouse over the events.
    ''' </summary>
    Protected Overrides Function GetEventAt(ByVal X As Integer, ByVal Y As Integer) As Object
        Return Nothing
    End Function
#End Region

#Region "Recording"
    Public Overrides Sub UpdateRecordingEvents()
        If recordingEvents.Count > 0 Then Redraw()
    End Sub

    Public Overrides Sub RemoveRecordingEvents()
        recordingEvents.Clear()
        Redraw()
    End Sub

    Protected Overrides Sub PaintPreview(ByVal g As Graphics)
        For Each Rec As RecordingEvent In recordingEvents
            Dim X1 As Integer = BeatToPixel(Rec.StartBeatN)
            Dim X2 As Integer = Math.Max(X1 + 1, BeatToPixel(Rec.GetEndBeatN()))
            If X2 < Rect.X OrElse X1 > Rect.Right Then Continue For

            Dim Body As New Rectangle(X1, Rect.Y + 1, X2 - X1, Math.Max(1, Rect.Height - 3))
            g.FillRectangle(If(Rec.PunchInMode, RecordingBrush, RecordingOverlapBrush), Body)
            If Rec.WaveSnapshot IsNot Nothing Then
                DrawRecordingWave(g, Rec, Body)
            End If
            g.DrawRectangle(RecordingPen, Body.X, Body.Y, Body.Width - 1, Body.Height - 1)
            g.DrawString("Recording " & CStr(Rec.RecordingNumber), CaptionFont, Brushes.DarkRed, Math.Max(Body.X, Rect.X) + 2, Body.Y + 1)
        Next
    End Sub

    Private Sub DrawRecordingWave(ByVal g As Graphics, ByVal Rec As RecordingEvent, ByVal Body As Rectangle)
        ' RecWavesnapshot has no ratio of its own until it is given the engine's.
        If Rec.WaveSnapshot.RatioMS <= 0 AndAlso Rec.EngineSnapshot IsNot Nothing Then Rec.WaveSnapshot.RatioMS = Rec.EngineSnapshot.RatioMS
        GFWaveformCtrl.DrawWave(g, Rec.WaveSnapshot, Body, Rect.X, Rect.Right, 0, Rec.LengthMS, 1, 0, 0, RecordingPen)
    End Sub
#End Region

End Class
