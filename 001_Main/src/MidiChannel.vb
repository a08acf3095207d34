Option Strict On
Imports AudioEngine
Imports GUIControls


Public Class MidiChannel
    Inherits ChannelParentClass 'Group related functions and variables.
    Implements iMidiChannel, iChannelCommonProperties 'For GFTrackController User Control

    Public Event UpdateAutomatedProperties As iMidiChannel.UpdateAutomatedPropertiesEventHandler Implements iMidiChannel.UpdateAutomatedProperties
    Public Event UpdateTitleBar As iMidiChannel.UpdateTitleBarEventHandler Implements iMidiChannel.UpdateTitleBar
    Public Event UpdateProperties As iMidiChannel.UpdatePropertiesEventHandler Implements iMidiChannel.UpdateProperties
    Public Event UpdateALL As iMidiChannel.UpdateALLEventHandler Implements iMidiChannel.UpdateALL
    Public Event StartPlayback As iMidiChannel.StartPlaybackEventHandler Implements iMidiChannel.StartPlayback
    Public Event StopPlayback As iMidiChannel.StopPlaybackEventHandler Implements iMidiChannel.StopPlayback

    'VARS
    Private iAutomationOBJ As iAutomation = New MidiChannel_iAutomation(Me)
    Public Automation As List(Of AutomationClass) = New List(Of AutomationClass)

    Public AudioEngineEvents As MidiEventsData


#Region "Properties: iMidiChannel Implementation"
    Public Property AutomationMode() As iAudioChannelDefinitions.AutomationMode_Enum Implements iMidiChannel.AutomationMode
        Get
            Return wAutomationMode
        End Get
        Set(ByVal value As iAudioChannelDefinitions.AutomationMode_Enum)
            wAutomationMode = value

            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Private wChannelName As String = "Midi channel"
    ''' <summary>
    ''' Shadows hides the base member, so code that holds this object as ChannelParentClass gets the
    ''' base ChannelName, not this one.
    ''' </summary>
    Public Shadows Property ChannelName() As String Implements iMidiChannel.ChannelName
        Get
            Return wChannelName
        End Get
        Set(ByVal Value As String)
            wChannelName = Value

            RaiseEvent UpdateTitleBar(Me)
        End Set
    End Property

    Public Shadows Event MsgToProject(ByVal sender As MidiChannel, ByVal MsgType As MsgToProjectENUM, ByVal Param As Object, ByVal Param2 As Object)

    Public Property OutputInstrumentID() As Long
        Get
            Return wOutputInstID
        End Get
        Set(ByVal value As Long)
            ' The channel is detached from the instrument it feeds now before it is attached to
            ' the new one, so it never feeds two instruments at once. Picking the same instrument
            ' again detaches it and then adds it back.
            Project.VSTi.Util_RemoveMidiChannelFromVSTi(wOutputInstID, AudioEngineChannel.ObjectID)

            wOutputInstID = value
            Dim VST As VstInstruments.VstInstrument = Project.VSTi.GetVSTInstrument(value)
            VST.VSTFx.MidiInputs.Add(AudioEngineChannel)
        End Set
    End Property

    Public Property OutputMidiChannel() As Integer
        Get
            Return AudioEngineChannel.OutputChannel
        End Get
        Set(ByVal value As Integer)
            ' Only the low four bits are kept, so the value always lands in 0 to 15. For example
            ' 16 becomes 0, 17 becomes 1 and -1 becomes 15.
            AudioEngineChannel.OutputChannel = value And 15
        End Set
    End Property

    Public Property ChannelNumber() As Integer Implements iMidiChannel.ChannelNumber
        Get
            Return wChannelNumber
        End Get
        Set(ByVal Value As Integer)
            wChannelNumber = Value
        End Set
    End Property

    Public Shadows Event TitleBar_RightClick(ByVal iID As Integer)

    Public Shadows Event ChannelSelected(ByVal iID As Integer)

    Private wEnabled As Boolean = True
    Public Property Enabled() As Boolean Implements iMidiChannel.Enabled
        Get
            Return wEnabled
        End Get
        Set(ByVal Value As Boolean)
            wEnabled = Value
        End Set
    End Property

    Private wEventsColorRGB As Integer = 2
    Public Property EventsColorRGB() As Integer Implements iMidiChannel.EventsColorRGB
        Get
            Return wEventsColorRGB
        End Get
        Set(ByVal Value As Integer)
            wEventsColorRGB = Value
        End Set
    End Property

    ''' <summary>
    ''' The default height is scaled for the screen DPI.
    ''' </summary>
    Private wHeightPixels As Integer = GUIControls.DPI.ScaleY(100)
    Public ReadOnly Property HeightPixels() As Integer Implements iMidiChannel.HeightPixels
        Get
            Return wHeightPixels
        End Get
    End Property

    Private wInput As String = "FT 1 in"
    ''' <summary>
    ''' Only the input menu changes this value, and it holds the text of the chosen menu item.
    ''' </summary>
    Public ReadOnly Property InputName() As String Implements iMidiChannel.InputDevice
        Get
            Return wInput
        End Get
    End Property

    Private wMonitorInput As Boolean
    Public Property MonitorInput() As Boolean Implements iMidiChannel.MonitorInput
        Get
            Return wMonitorInput
        End Get
        Set(ByVal Value As Boolean)
            wMonitorInput = Value

            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Public Property Mute() As Boolean Implements iMidiChannel.Mute
        Get
            Return wMute
        End Get
        Set(ByVal Value As Boolean)
            wMute = Value

            RaiseEvent UpdateProperties(Me)

            ' Property listeners are told first, then the project, which can react to the mute
            ' change across tracks.
            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelMuteChanged, Nothing, Nothing)
        End Set
    End Property

    Public ReadOnly Property OutputName() As String Implements iMidiChannel.OutputInstrument
        Get
            ' An ID of 0 means no instrument is set, and it shows as "-".
            If wOutputInstID = 0 Then Return "-"

            Dim VST As VstInstruments.VstInstrument = Project.VSTi.GetVSTInstrument(wOutputInstID)
            Return VST.DisplayName
        End Get
    End Property

    Public Property Pan() As Double Implements iMidiChannel.Pan
        Get
            Return wPan
        End Get
        Set(ByVal Value As Double)
            wPan = Value
            ' The engine gets a whole number and this class keeps the exact Double. CInt rounds
            ' halves to even, so 0.5 gives 0 and 1.5 gives 2.
            AudioEngineChannel.Pan = CInt(Value)

        End Set
    End Property

    Public Property Record() As Boolean Implements iMidiChannel.Record
        Get
            Return wRecord
        End Get
        Set(ByVal value As Boolean)
            wRecord = value

            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Public Shadows Event Resize As iMidiChannel.ResizeEventHandler Implements iMidiChannel.Resize

    Public Function ShowInputDeviceMenu(ByVal Owner As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowInputDeviceMenu
        Dim OldValue As String = wInput
        Dim menu As New ContextMenu
        menu.MenuItems.Add("Input 1", New System.EventHandler(AddressOf InputMenu_Click))
        menu.MenuItems.Add("Input 2", New System.EventHandler(AddressOf InputMenu_Click))

        menu.Show(Owner, New System.Drawing.Point(X, Y))
        ' The result below relies on the click handler having already changed wInput. DoEvents
        ' handles any pending messages, including that click, before the comparison.
        Application.DoEvents()

        ' Returns True only when a different input was picked. Closing the menu or picking the
        ' current input returns False.
        If OldValue <> wInput Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub InputMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnu As MenuItem = DirectCast(sender, MenuItem)
        wInput = mnu.Text
    End Sub
    Public Function ShowOutputDeviceMenu(ByVal Owner As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowOutputDeviceMenu
        Dim menu As New ContextMenu

        For Each VST As VstInstruments.VstInstrument In Project.VSTi.VSTInstrumentList
            Dim mnu As MenuItem = menu.MenuItems.Add(VST.DisplayName, New System.EventHandler(AddressOf OutputMenu_Click))
            ' The instrument ID is kept in Tag and read back with CLng in OutputMenu_Click.
            mnu.Tag = VST.ID
        Next

        ' The ID is compared as text. Picking the instrument that is already set returns False,
        ' even though its setter still runs.
        Dim OldValue As String = CStr(wOutputInstID)
        menu.Show(Owner, New System.Drawing.Point(X, Y))
        Application.DoEvents()

        If OldValue <> CStr(wOutputInstID) Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub OutputMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnu As MenuItem = DirectCast(sender, MenuItem)
        Dim VSTi_ID As Long = CLng(mnu.Tag)
        OutputInstrumentID = VSTi_ID
    End Sub

    Private wSolo As Boolean
    Public Property Solo() As Boolean Implements iMidiChannel.Solo
        Get
            Return wSolo
        End Get
        Set(ByVal Value As Boolean)
            wSolo = Value

            RaiseEvent UpdateProperties(Me)

            ' The project is told so it can react to the solo change across tracks.
            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelSoloChanged, Nothing, Nothing)
        End Set
    End Property

    Public Property TitleColorIndex() As Integer Implements iMidiChannel.TitleColorIndex
        Get
            Return wTitleColorIndex
        End Get
        Set(ByVal Value As Integer)
            wTitleColorIndex = Value
        End Set
    End Property

    Private wVolume As Integer = 64
    Public Property Volume() As Integer Implements iMidiChannel.Volume
        Get
            Return wVolume
        End Get
        Set(ByVal Value As Integer)
            wVolume = Value
            ' The value is passed to the engine unchanged. This class sets no range on it.
            AudioEngineChannel.Volume = Value
        End Set
    End Property

    Private wTitleColorIndex As Integer = 2
    Public Property ShowInput() As Boolean Implements iMidiChannel.ShowInput
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Public Property ShowRecordButton() As Boolean Implements iMidiChannel.ShowRecordButton
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private wVelocity As Integer = 100
    Public Property Velocity() As Integer Implements iMidiChannel.Velocity
        Get
            Return wVelocity
        End Get
        Set(ByVal Value As Integer)
            wVelocity = Value
            ' The / operator always gives a Double, so 75 becomes a factor of 0.75, not 0. 100 is
            ' 1.0 and 150 is 1.5.
            AudioEngineChannel.VelocityFactor = Value / 100
        End Set
    End Property

    Public ReadOnly Property BankText() As String Implements iMidiChannel.BankText
        Get
            Return "0"
        End Get
    End Property

    Public ReadOnly Property PatchText() As String Implements iMidiChannel.PatchText
        Get
            Return "Acoustic Grand Piano 1"
        End Get
    End Property
    Public Function ShowBankMenu(ByVal OwnerCtrl As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowBankMenu
        Return True
    End Function

    Public Function ShowPatchMenu(ByVal OwnerCtrl As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowPatchMenu
        Return True
    End Function

    Private wTranspose As Integer
    Public Property Transpose() As Integer Implements iMidiChannel.Transpose
        Get
            Return wTranspose
        End Get
        Set(ByVal Value As Integer)
            wTranspose = Value
            ' The value is passed to the engine unchanged.
            AudioEngineChannel.Transpose = Value
        End Set
    End Property

    Public Overloads Sub SetHeight(ByVal NewHeight As Integer) Implements iMidiChannel.SetHeight
        wHeightPixels = NewHeight
    End Sub
    Public Overrides ReadOnly Property EventsObj() As Object
        Get
            Return AudioEngineEvents
        End Get
    End Property

    Private wSelected As Boolean
    Public Property Selected() As Boolean
        Get
            Return wSelected
        End Get
        Set(ByVal Value As Boolean)
            ' Setting the same value again does nothing, so there is no redraw and no
            ' ChannelSelected event.
            If wSelected <> Value Then
                wSelected = Value
                Project.RaiseEvent_RedrawTrackController(Me, ID)

                RaiseEvent ChannelSelected(ID)
            End If
        End Set
    End Property

    Public Sub RaiseEvent_UpdateProperties() Implements iMidiChannel.RaiseEvent_UpdateProperties
        RaiseEvent UpdateProperties(Me)
    End Sub

    Public Sub RaiseEvent_StartPlayback() Implements iMidiChannel.RaiseEvent_StartPlayback
        RaiseEvent StartPlayback()
    End Sub
    Public Sub RaiseEvent_StopPlayback() Implements iMidiChannel.RaiseEvent_StopPlayback
        RaiseEvent StopPlayback()
    End Sub

    Public Sub SaveUndoState(ByVal Title As String, ByVal UndoType As UndoStateTypeENUM, ByVal TypeID As Integer, ByVal DataStoreMode As Integer, ByVal ForceUndo As Boolean)
        ' ForceUndo stores a step even when ShouldAddUndo would skip it.
        If ForceUndo OrElse Project.Undo.ShouldAddUndo(ID, UndoType, TypeID) Then
            Dim Undo As New UndoClass(Title, ID, UndoType, TypeID)

            Select Case UndoType
                Case UndoStateTypeENUM.ChannelSignalSettings
                    ' This captures the settings as they are now, so call it before changing them.
                    Dim BlockSettings As New UndoState.ChannelSignalSettings
                    BlockSettings.SaveState(Project, ID)
                    Undo.States.Add(BlockSettings)

                Case Else
                    Throw New Exception("TODO")
            End Select

            Project.Undo.AddUndo(Undo)
        End If
    End Sub
#End Region


    Public Property EditMode() As GFTrackEditSettingsCtrl.EditModeENUM Implements iMidiChannel.EditMode
        Get
            Return wEditMode
        End Get
        Set(ByVal Value As GFTrackEditSettingsCtrl.EditModeENUM)
            wEditMode = Value
        End Set
    End Property

    Public ReadOnly Property AutomationInfo() As iAutomation Implements iMidiChannel.AutomationInfo
        Get
            Return Me.iAutomationOBJ
        End Get
    End Property

    Public Sub ClearChannelSelection() Implements iMidiChannel.ClearChannelSelection
        Project.Util.ClearChannelSelection()
    End Sub

    Public Sub TitleBarDoubleClick() Implements iMidiChannel.TitleBarDoubleClick
        Dim NewName As String = InputBox("New Name", "Change track name", ChannelName)
        ' InputBox returns an empty string on Cancel too. In both cases the name stays as it is
        ' and no undo step is stored.
        If NewName = "" Then Exit Sub

        Dim Undo As New UndoClass("change track name", ID, Main.UndoState.UndoStateTypeENUM.ChannelSettings, 0)
        ' The snapshot is taken before the new name is assigned, so undoing brings back the old
        ' name. Keep this order.
        Dim UndoState As New UndoState.ChannelPropertiesChange
        UndoState.SaveState(Project, ID)
        Undo.States.Add(UndoState)
        Project.Undo.AddUndo(Undo)
        ' The setter raises UpdateTitleBar. The redraw below refreshes the whole track controller.
        ChannelName = NewName
        Project.RaiseEvent_RedrawTrackController(Me, ID)
    End Sub

    Public Sub TitleBarRightClick() Implements iMidiChannel.TitleBarRightClick
        RaiseEvent TitleBar_RightClick(ID)
    End Sub

    Private Sub MidiChannel_UpdateALL() Handles Me.UpdateALL

    End Sub


#Region "IChannelCommonProperties"
    Private wVisible As Boolean = True
    Public Shadows Property Visible() As Boolean Implements IChannelCommonProperties.Visible
        Get
            Return wVisible
        End Get
        Set(ByVal value As Boolean)
            wVisible = value
        End Set
    End Property

    Public ReadOnly Property iID() As Long Implements IChannelCommonProperties.iID
        Get
            ' This exposes the base ID as a Long for the common properties interface.
            Return MyBase.ID
        End Get
    End Property

    ''' <summary>
    ''' This goes through ChannelName, so setting Title also raises UpdateTitleBar.
    ''' </summary>
    Public Overloads Property Title() As String Implements IChannelCommonProperties.Title
        Get
            Return ChannelName
        End Get
        Set(ByVal value As String)
            ChannelName = value
        End Set
    End Property

#End Region



    Public Sub New(ByVal Project As ProjectClass)
        ' Project is set first because the ID below is read from it.
        MyBase.Project = Project

        ' The ID comes from the project's counter.
        ID = Project.IDCounter
        AudioEngineEvents = New AudioEngine.MidiEventsData
    End Sub


End Class
