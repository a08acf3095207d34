' Declares the contract an audio mixer channel presents to the GUI controls: mixing values, names
' and colours, insert and aux slots, menu and undo calls, and events that announce changes. The
' automation-mode enum is declared in its own namespace, and iMidiChannel uses it as well, so both
' channel types share one set of modes. Behaviour and stored state belong to the implementing
' class; this only fixes names and signatures.
Namespace iAudioChannelDefinitions
''' <summary>
''' The values are set explicitly and the enum has no Flags attribute, so Both is a value of its
''' own. Read Or Write gives 0 Or 1 = 1, which is Write, not Both.
''' </summary>
Public Enum AutomationMode_Enum
    Read = 0
    Write = 1
    Both = 2
End Enum
End Namespace

''' <summary>
''' The interface is declared outside the namespace, so the enum and the insert and aux data classes
''' must be qualified with iAudioChannelDefinitions, as the members below are.
''' </summary>
Public Interface iAudioChannel

    Property AutomationMode As iAudioChannelDefinitions.AutomationMode_Enum
    Property Pan As Double
    Property Trim As Double
    Property Volume As Double
    Property PhaseInvert As Boolean
    ReadOnly Property InputName As String
    ReadOnly Property OutputName As String
    Property MonitorInput As Boolean
    Property Mute As Boolean
    Property Solo As Boolean
    Property Record As Boolean
    Property Enabled As Boolean
    Property ShowRecordButton As Boolean
    Property ShowInput As Boolean

    ''' <summary>
    ''' True if we show a PhaseInvert button in the context menu
    ''' </summary>
    ReadOnly Property ShowPhaseButton As Boolean
    ReadOnly Property ShowAutomationButton As Boolean
    Property ChannelNumber As Integer
    Property ChannelName As String
    Property VU_Meter_AlwaysOutputMode As Boolean
    Property EventsColorRGB As Integer
    Property TitleColorIndex As Integer
    Property Selected As Boolean
    ReadOnly Property HeightPixels As Integer
    ReadOnly Property AutomationInfo As iAutomation

    ReadOnly Property TotalAux As Integer
    ReadOnly Property TotalInserts As Integer
    ReadOnly Property InsertData(ByVal Index As Integer) As iAudioChannelDefinitions.InsertDataClass
    ''' <summary>
    ''' The Integer overload reads by list position, the Object overload by the aux's ID.
    ''' </summary>
    ReadOnly Property AuxData(ByVal Index As Integer) As iAudioChannelDefinitions.AuxDataClass
    ''' <summary>
    ''' Overload resolution picks the Integer version for an Integer argument, so an ID held in an
    ''' Integer variable must be passed as Object to be looked up by ID instead of by position.
    ''' </summary>
    ReadOnly Property AuxData(ByVal ID As Object) As iAudioChannelDefinitions.AuxDataClass
    Property EditMode As GFTrackEditSettingsCtrl.EditModeENUM
    Property VoiceRemoval As Double
    Property Visible As Boolean
    ''' <summary>
    ''' The insert is removed by ID, the same key that ShowInsertGUI and ShowInsertContextMenu take,
    ''' not by InsertData's position.
    ''' </summary>
    Sub RemoveInsert(ByVal ID As Object)

    ''' <summary>
    ''' Shows the context menu and returns true if successful
    ''' </summary>
    Function ShowInputDeviceMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean

    Sub SaveUndoState(ByVal Title As String, ByVal UndoType As UndoStateTypeENUM, ByVal TypeID As Integer, ByVal DataStoreMode As Integer, ByVal ForceUndo As Boolean)


    Function ShowOutputDeviceMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
    Sub ClearChannelSelection()
    Sub TitleBarDoubleClick()
    Sub TitleBarRightClick()

    Sub ShowInsertGUI(ByVal ID As Object)

    Sub ShowInsertContextMenu(ByVal ID As Object, ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer)
    Sub ShowInsertWorkAreaContextMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer)
    Sub ShowAuxWorkAreaContextMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer)


    ''' <summary>
    ''' Aux settings change one entry at a time by ID, while insert settings are replaced as a whole
    ''' list.
    ''' </summary>
    Function ChangeAuxSettings(ByVal AuxID As Object, ByVal NewData As iAudioChannelDefinitions.AuxDataClass) As Boolean
    Function ChangeInsertSettings(ByVal InsertList As List(Of iAudioChannelDefinitions.InsertDataClass)) As Boolean

    ''' <summary>
    ''' Sender identifies the channel. The ID variants name a single aux or insert, and the All
    ''' variants cover the whole set.
    ''' </summary>
    Event UpdateAux(ByVal Sender As Object, ByVal ID As Object)
    Event UpdateAllAux(ByVal Sender As Object)
    Event UpdateInsert(ByVal Sender As Object, ByVal ID As Object)
    Event UpdateAllInserts(ByVal Sender As Object)
    Event UpdateProperties(ByVal Sender As Object)
    Event UpdateAutomatedProperties(ByVal Sender As Object)
    Event UpdateALL(ByVal Sender As Object)
    Event UpdateVUMeterMode(ByVal Sender As Object)
    Event UpdateTitleBar(ByVal Sender As Object)


    ''' <summary>
    ''' These events take no arguments, so a handler cannot tell from the event alone which channel
    ''' raised it.
    ''' </summary>
    Event StartPlayback()
    Event StopPlayback()
    Event Update()
    Event Resize()
End Interface
