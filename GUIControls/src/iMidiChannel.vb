''' <summary>
''' Declares the contract a MIDI channel presents to the GUI controls, parallel to iAudioChannel but
''' with integer Volume, Velocity and Transpose, patch and bank text and menus, and no insert or aux
''' slots. It reuses the audio channel's AutomationMode enum and the shared iAutomation interface.
''' It also adds SetHeight and public RaiseEvent_ methods. A Visual Basic event can only be raised
''' from inside its declaring class, so outside code that wants listeners told about property
''' changes or playback start and stop has to call those methods.
''' </summary>
Public Interface iMidiChannel
    Property AutomationMode As iAudioChannelDefinitions.AutomationMode_Enum
    Property Pan As Double
    Property Velocity As Integer
    Property Volume As Integer
    Property Transpose As Integer
    ReadOnly Property InputName As String
    ReadOnly Property OutputName As String
    ReadOnly Property PatchText As String
    ReadOnly Property BankText As String
    Property MonitorInput As Boolean
    Property Selected As Boolean
    Property Mute As Boolean
    Property Solo As Boolean
    Property Record As Boolean
    Property Enabled As Boolean
    Property ShowRecordButton As Boolean
    Property ShowInput As Boolean

    Property ChannelNumber As Integer
    Property ChannelName As String
    Property EventsColorRGB As Integer
    Property TitleColorIndex As Integer
    ReadOnly Property HeightPixels As Integer
    ReadOnly Property AutomationInfo As iAutomation

    Sub SaveUndoState(ByVal Title As String, ByVal UndoType As UndoStateTypeENUM, ByVal TypeID As Integer, ByVal DataStoreMode As Integer, ByVal ForceUndo As Boolean)
    Property EditMode As GFTrackEditSettingsCtrl.EditModeENUM
    Sub SetHeight(ByVal NewHeight As Integer)
    Sub RaiseEvent_UpdateProperties()
    Sub RaiseEvent_StartPlayback()
    Sub RaiseEvent_StopPlayback()
    Sub ClearChannelSelection()
    Sub TitleBarDoubleClick()
    Sub TitleBarRightClick()

    Function ShowInputDeviceMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
    Function ShowOutputDeviceMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
    Function ShowPatchMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
    Function ShowBankMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean

    Event UpdateProperties(ByVal Sender As Object)
    Event UpdateAutomatedProperties(ByVal Sender As Object)
    Event UpdateALL(ByVal Sender As Object)
    Event UpdateTitleBar(ByVal Sender As Object)

    Event Resize()
    Event StartPlayback()
    Event StopPlayback()

End Interface
