' Holds metronome settings (on/off flags, a millisecond timing value, volume and the path of the
' sound file) behind read-only properties. The constructor sets the defaults, and LoadXMLData
' replaces the values from an XML fragment whose master tag must name this class. In undo mode
' only the timing value is restored, and the rest of the settings keep their current values.
Namespace Eam1Import

Class Metronome_Class
    Private wMetronome_Enabled As Boolean
    Private wMetronome_PlayerEnabled As Boolean
    Private wMetronome_RecorderEnabled As Boolean
    Private wMetronome_Volume As Integer
    Public ReadOnly Property Metronome_Enabled() As Boolean
        Get
            Metronome_Enabled = wMetronome_Enabled
        End Get
    End Property
    ''' <summary>
    ''' Millisecond value. It is 750 after construction and also when the XML element is missing.
    ''' </summary>
    Private wMetronome_TimeMs As Double

    Private wMetronome_StreamHandle As Integer
    Private wMetronome_FilePath As String

    Public ReadOnly Property Metronome_TimeMs() As Double
        Get
            Metronome_TimeMs = wMetronome_TimeMs
        End Get
    End Property

    Public ReadOnly Property Metronome_PlayerEnabled() As Boolean
        Get
            Metronome_PlayerEnabled = wMetronome_PlayerEnabled
        End Get
    End Property

    Public ReadOnly Property Metronome_RecorderEnabled() As Boolean
        Get
            Metronome_RecorderEnabled = wMetronome_RecorderEnabled
        End Get
    End Property

    Public ReadOnly Property Metronome_Volume() As Integer
        Get
            Metronome_Volume = wMetronome_Volume
        End Get
    End Property

    Public ReadOnly Property Metronome_FilePath() As String
        Get
            Metronome_FilePath = wMetronome_FilePath
        End Get
    End Property

    ''' <summary>
    ''' Sets the defaults. Enabled and PlayerEnabled keep the Boolean default False, the recorder
    ''' flag is on, volume is 100, and the sound file sits in a sounds folder under the application
    ''' directory.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        wMetronome_TimeMs = 750
        wMetronome_Volume = 100
        wMetronome_RecorderEnabled = True
        wMetronome_FilePath = My.Application.Info.DirectoryPath & "\sounds\hihat.wav"

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Returns True only when the master tag matches. Otherwise it returns False and leaves every
    ''' field untouched. Each ReadElement call is given the same default the constructor uses, so a
    ''' missing element puts back the constructor value rather than keeping the old one.
    ''' </summary>
    Public Function LoadXMLData(ByVal XMLData As String, ByVal UndoMode As Boolean) As Boolean
        Dim XMLRead As New UTIL_XMLRead

        XMLRead.HasMasterTag = True
        XMLRead.SetXMLString(XMLData)

        ' Both sides are lower-cased, so the tag matches regardless of case.
        If LCase(XMLRead.MasterTag) = LCase("Metronome_Class") Then

            XMLRead.ReadElement("wMetronome_TimeMs", wMetronome_TimeMs, 750, False)

            ' Undo mode restores only the timing value and leaves the flags, file path and volume
            ' as they are.
            If UndoMode = False Then
                XMLRead.ReadElement("wMetronome_Enabled", wMetronome_Enabled, False, False)
                XMLRead.ReadElement("wMetronome_PlayerEnabled", wMetronome_PlayerEnabled, False, False)
                XMLRead.ReadElement("wMetronome_RecorderEnabled", wMetronome_RecorderEnabled, True, False)
                XMLRead.ReadElement("wMetronome_FilePath", wMetronome_FilePath, My.Application.Info.DirectoryPath & "\sounds\hihat.wav", False)
                XMLRead.ReadElement("wMetronome_Volume", wMetronome_Volume, 100, False)
            End If

            LoadXMLData = True
        End If

    End Function

End Class
End Namespace
