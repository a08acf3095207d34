' Holds per-project view and recording options, plus a per-event cache of time signature grid
' settings that is built lazily by the default indexed property. The back-reference, the cache and
' the indexer are all excluded from XML serialization, and the parameterless constructor lets the
' XML serializer create the object. The indexer needs Project to be set, through the other
' constructor, because it reads the project's time signature list.
Option Strict On
Option Explicit On

Public Class Project_Settings

    <System.Xml.Serialization.XmlIgnore()> Public Project As ProjectClass

    Public Class TimeSignatureView
        Implements ICloneable


        ''' <summary>
        ''' Both are beat counts that the indexer derives from a time signature's numerator
        ''' (Data(0)) and its power-of-two denominator exponent (Data(1)).
        ''' </summary>
        Public HPenBeats As Double = 1
        Public HPen2Beats As Double = 4

        Public TSEventID As Long

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return Me.MemberwiseClone
        End Function

    End Class
    <System.Xml.Serialization.XmlIgnore()> Public ReadOnly DefaultTimeSignatureViewSetting As New TimeSignatureView

    <System.Xml.Serialization.XmlIgnore()> Public TimeSignatureViewSettingsList As New List(Of TimeSignatureView)

    ''' <summary>
    ''' The first lookup of an unknown ID appends a new entry to the list, so later lookups return
    ''' that same object.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Default Public ReadOnly Property TimeSignatureViewSettings(ByVal EventID As Long) As TimeSignatureView
        Get
            Dim sfx As TimeSignatureView = Me.pvGetTimeSignatureView(EventID)
            If sfx IsNot Nothing Then
                Return sfx
            End If


            'Searches for other time sign event in the list and copy the settings.
            Dim ev As AudioEngine.MidiEvent = Project_Util.FindMidiEventInList(EventID, Me.Project.TimeSignatureList)


            Dim newSetting As New TimeSignatureView
            For Each sg As AudioEngine.MidiEvent In Me.Project.TimeSignatureList
                ' The event itself is skipped, and the first other event with identical raw data
                ' that already has a setting is cloned, so equal signatures share their grid
                ' spacing.
                If sg.ID <> EventID AndAlso sg.IsRawDataEqualTO(ev) Then
                    'Copy settings from this one.
                    Dim sg2 As TimeSignatureView = Me.pvGetTimeSignatureView(sg.ID)
                    If sg2 IsNot Nothing Then
                        newSetting = CType(sg2.Clone, TimeSignatureView)
                        newSetting.TSEventID = EventID
                        Me.TimeSignatureViewSettingsList.Add(newSetting)
                        Return newSetting
                    End If
                End If
            Next

            ' Reached only when no matching setting was cloned; the spacing is then computed from
            ' the signature.
            newSetting.TSEventID = EventID

            ' An exponent of 2 means a denominator of 4, e.g. 3/4 gives 1 and 3.
            If ev.Data(1) = 2 Then
                newSetting.HPenBeats = 1
                newSetting.HPen2Beats = ev.Data(0)
            Else
                ' An exponent of 3 with a numerator divisible by 3 is grouped in dotted beats: 6/8
                ' gives 1.5 and 6 × 0.5 = 3, while 7/8 gives 0.5 and 3.5, and 2/2 gives 2 and 4.
                If ev.Data(1) = 3 And (ev.Data(0) Mod 3) = 0 Then
                    newSetting.HPenBeats = 1.5
                Else
                    newSetting.HPenBeats = (4 / (2 ^ ev.Data(1)))
                End If

                newSetting.HPen2Beats = ev.Data(0) * (4 / (2 ^ ev.Data(1)))
            End If

            Me.TimeSignatureViewSettingsList.Add(newSetting)
            Return newSetting

        End Get

    End Property



    Private Function pvGetTimeSignatureView(ByVal EventID As Long) As TimeSignatureView
        For Each tmp As TimeSignatureView In Me.TimeSignatureViewSettingsList
            If tmp.TSEventID = EventID Then
                Return tmp
            End If
        Next
        Return Nothing
    End Function


    Public Sub New(ByVal Project As ProjectClass)
        MyBase.New()
        Me.Project = Project
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public GridView() As Boolean = {False, False, False, True}
    Enum RecordModeENUM
        Overlap
        PunchIn
        PunchInWithMute
    End Enum

    Public RecordMode As RecordModeENUM = RecordModeENUM.Overlap
    Public RecordingCounter As Integer = 1
    Public JumpBackAfterPlayback As Boolean = True
End Class
