''' <summary>
''' The properties that audio and MIDI channels share, for code that handles either kind: the
''' track editor, the channel properties dialog and the clipboard.
''' </summary>
Public Interface iChannelCommonProperties

    ReadOnly Property iID As Long
    Property Title As String
    Property Visible As Boolean
    Property Selected As Boolean
    Property ChannelName As String
    Property ChannelNumber As Integer
    Property Enabled As Boolean
    Property EventsColorRGB As Integer
    Property TitleColorIndex As Integer
    ReadOnly Property HeightPixels As Integer
    Property EditMode As GUIControls.GFTrackEditSettingsCtrl.EditModeENUM

    Property Mute As Boolean
    Property Solo As Boolean
    Property Record As Boolean
    Property RecordMonitor As Boolean
    Property Pan As Double
    Property Volume As Integer

    ''' <summary>
    ''' The automation of this channel with the given ID, or Nothing.
    ''' </summary>
    Function GetAutomation(ByVal ID As Long) As AudioEngine.AutomationClass

End Interface
