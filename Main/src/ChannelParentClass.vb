''' <summary>
''' Base of AudioChannel and MidiChannel: the channel's ID, its project, its events object and the
''' properties that both kinds share. The channels shadow these members with their own; the values
''' kept here serve only what a channel does not map to iChannelCommonProperties itself.
''' </summary>
Public MustInherit Class ChannelParentClass
    Implements iChannelCommonProperties

    Public ID As Long
    Public Project As ProjectClass

    ''' <summary>
    ''' The channel's event list in the engine (AudioEventsData or MidiEventsData), seen by the
    ''' editing code through AudioEngine.iEventsCommonFunctions.
    ''' </summary>
    Public MustOverride ReadOnly Property EventsObj() As Object

    Public MustOverride Function GetAutomation(ByVal ID As Long) As AudioEngine.AutomationClass Implements iChannelCommonProperties.GetAutomation

#Region "iChannelCommonProperties"
    Public ReadOnly Property iID() As Long Implements iChannelCommonProperties.iID
        Get
            Return ID
        End Get
    End Property

    Public Property Title() As String Implements iChannelCommonProperties.Title
        Get
            Return ChannelName
        End Get
        Set(ByVal value As String)
            ChannelName = value
        End Set
    End Property

    Public Property ChannelName As String Implements iChannelCommonProperties.ChannelName
    Public Property ChannelNumber As Integer Implements iChannelCommonProperties.ChannelNumber
    Public Property Visible As Boolean = True Implements iChannelCommonProperties.Visible
    Public Property Selected As Boolean Implements iChannelCommonProperties.Selected
    Public Property Enabled As Boolean = True Implements iChannelCommonProperties.Enabled
    Public Property EventsColorRGB As Integer Implements iChannelCommonProperties.EventsColorRGB
    Public Property TitleColorIndex As Integer Implements iChannelCommonProperties.TitleColorIndex
    Public ReadOnly Property HeightPixels As Integer Implements iChannelCommonProperties.HeightPixels
    Public Property EditMode As GUIControls.GFTrackEditSettingsCtrl.EditModeENUM Implements iChannelCommonProperties.EditMode
    Public Property Mute As Boolean Implements iChannelCommonProperties.Mute
    Public Property Solo As Boolean Implements iChannelCommonProperties.Solo
    Public Property Record As Boolean Implements iChannelCommonProperties.Record
    Public Property MonitorInput As Boolean Implements iChannelCommonProperties.RecordMonitor
    Public Property Pan As Double Implements iChannelCommonProperties.Pan
    Public Property Volume As Integer Implements iChannelCommonProperties.Volume
#End Region

End Class
