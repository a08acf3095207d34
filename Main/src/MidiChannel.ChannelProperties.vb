' Holds the state of one MIDI track and exposes it through the MIDI-channel and common-channel
' interfaces. Each setter stores the value in a private backing field. Depending on the property,
' it then raises an event for the UI to refresh the title bar or properties, pushes the value to
' the engine channel, or does both; mute and solo also send a message to the project. The
' constructor takes the ID from the project and binds the event data to the project's MIDI clock.
' The Pan, Volume, Velocity and Transpose setters dereference AudioEngineChannel, so that field
' must be assigned before any of them is called, or they throw.
Imports GUIControls

Partial Public Class MidiChannel
    Inherits ChannelParentClass
    Implements iMidiChannel
    Implements iChannelCommonProperties

    ''' <summary>
    ''' Built during field initialization, before the constructor body assigns Project, so this
    ''' channel has no project yet when the object is created; AutomationInfo hands it out.
    ''' </summary>
    Private iAutomationOBJ As New MidiChannel_iAutomation(Me)
    ''' <summary>
    ''' Searched front to back by GetAutomation, so on duplicate IDs the earlier entry wins.
    ''' </summary>
    Public Automation As New List(Of AudioEngine.AutomationClass)
    Public AudioEngineChannel As AudioEngine.MidiChannel
    Public AudioEngineEvents As AudioEngine.MidiEventsData

    Private wSelected As Boolean
    Private wAutomationMode As iAudioChannelDefinitions.AutomationMode_Enum
    Private wPan As Double
    ''' <summary>
    ''' Percentage: the Velocity setter divides it by 100, so the default of 100 gives the engine a
    ''' factor of 1.0.
    ''' </summary>
    Private wVelocity As Int32 = 100
    Private wVolume As Int32 = 64
    Private wTranspose As Integer
    Private wMonitorInput As Boolean
    Private wMute As Boolean
    Private wSolo As Boolean
    Private wRecord As Boolean
    Private wEnabled As Boolean = True
    Private wChannelNumber As Integer
    Private wChannelName As String = "Midi channel"
    ''' <summary>
    ''' Replaced by the text of whichever item is clicked in the input menu; InputName reports it.
    ''' </summary>
    Private wInput As String = "FT 1 in"
    Private wOutputInstID As Long
    ''' <summary>
    ''' Stored as a packed ARGB integer, not as a Color.
    ''' </summary>
    Private wEventsColorRGB As Int32 = Color.DodgerBlue.ToArgb
    Private wTitleColorIndex As Int32 = 2
    ''' <summary>
    ''' Scaled for the screen's vertical DPI; only SetHeight changes it afterwards.
    ''' </summary>
    Private wHeightPixels As Integer = DPI.ScaleY(100)
    Private wEditMode As GFTrackEditSettingsCtrl.EditModeENUM = GFTrackEditSettingsCtrl.EditModeENUM.All


    Public Event UpdateAutomatedProperties As iMidiChannel.UpdateAutomatedPropertiesEventHandler Implements iMidiChannel.UpdateAutomatedProperties
    Public Event UpdateTitleBar(ByVal Sender As Object) Implements iMidiChannel.UpdateTitleBar
    Public Event UpdateProperties(ByVal Sender As Object) Implements iMidiChannel.UpdateProperties
    Public Event UpdateALL(ByVal Sender As Object) Implements iMidiChannel.UpdateALL
    Public Event StartPlayback() Implements iMidiChannel.StartPlayback
    Public Event StopPlayback() Implements iMidiChannel.StopPlayback
    Public Event MsgToProject(ByVal Sender As Object, ByVal Msg As MsgToProjectENUM, ByVal Par1 As Object, ByVal Par2 As Object)

    Public Event TitleBar_RightClick(ByVal ChannelID As Long)
    Public Event ChannelSelected(ByVal ChannelID As Long)
    Public Event Resize As iMidiChannel.ResizeEventHandler Implements iMidiChannel.Resize


    Public Sub New(ByVal Project As ProjectClass)
        Me.Project = Project
        ' Selection, title-bar events, undo records and redraw requests all identify this channel
        ' by this ID.
        Me.ID = Project.IDCounter
        Me.AudioEngineEvents = New AudioEngine.MidiEventsData
        ' The engine's Init reads the events through the project's clock.
        Me.AudioEngineEvents.MidiClock = Project.AudioEngine.MidiClock
    End Sub


#Region "Properties"
    Public Property AutomationMode As iAudioChannelDefinitions.AutomationMode_Enum Implements iMidiChannel.AutomationMode
        Get
            Return wAutomationMode
        End Get
        Set(ByVal value As iAudioChannelDefinitions.AutomationMode_Enum)
            Me.wAutomationMode = value
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property


    Public Property ChannelName() As String Implements iMidiChannel.ChannelName, iChannelCommonProperties.ChannelName
        Get
            Return wChannelName
        End Get
        Set(ByVal Value As String)
            wChannelName = Value
            RaiseEvent UpdateTitleBar(Me)
        End Set
    End Property


    Public Property ChannelNumber() As Integer Implements iMidiChannel.ChannelNumber, iChannelCommonProperties.ChannelNumber
        Get
            Return Me.wChannelNumber
        End Get
        Set(ByVal value As Integer)
            Me.wChannelNumber = value
        End Set
    End Property

    Public Property Enabled() As Boolean Implements iMidiChannel.Enabled, iChannelCommonProperties.Enabled
        Get
            Return wEnabled
        End Get
        Set(ByVal Value As Boolean)
            wEnabled = Value
        End Set
    End Property


    Public Property EventsColorRGB() As Integer Implements iMidiChannel.EventsColorRGB, iChannelCommonProperties.EventsColorRGB
        Get
            Return wEventsColorRGB
        End Get
        Set(ByVal Value As Integer)
            wEventsColorRGB = Value
        End Set
    End Property


    Public ReadOnly Property HeightPixels() As Integer Implements iMidiChannel.HeightPixels, iChannelCommonProperties.HeightPixels
        Get
            Return wHeightPixels
        End Get
    End Property

    Public ReadOnly Property InputName() As String Implements iMidiChannel.InputName
        Get
            Return wInput
        End Get
    End Property

    ''' <summary>
    ''' Also serves the common interface's RecordMonitor, so both names read and write the same
    ''' field.
    ''' </summary>
    Public Property MonitorInput() As Boolean Implements iMidiChannel.MonitorInput, iChannelCommonProperties.RecordMonitor
        Get
            Return wMonitorInput
        End Get
        Set(ByVal Value As Boolean)
            wMonitorInput = Value
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Public Property Mute() As Boolean Implements iMidiChannel.Mute, iChannelCommonProperties.Mute
        Get
            Return wMute
        End Get
        Set(ByVal Value As Boolean)
            ' Raises the UI refresh first, then tells the project, which can recompute mute state
            ' across channels.
            wMute = Value
            RaiseEvent UpdateProperties(Me)
            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelMuteChanged, Nothing, Nothing)
        End Set
    End Property

    Public Property Pan() As Double Implements iMidiChannel.Pan, iChannelCommonProperties.Pan
        Get
            Return Me.wPan
        End Get
        Set(ByVal Value As Double)
            wPan = Value
            ' The engine takes an integer, so CInt rounds half to even: 12.7 becomes 13, 0.5
            ' becomes 0, and 1.5 becomes 2. The getter still returns the unrounded Double.
            AudioEngineChannel.Pan = CInt(Value)
        End Set
    End Property


    Public Property Record() As Boolean Implements iMidiChannel.Record, iChannelCommonProperties.Record
        Get
            Return wRecord
        End Get
        Set(ByVal Value As Boolean)
            wRecord = Value
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property


    Public Function ShowInputDeviceMenu(ByVal Owner As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowInputDeviceMenu
        Dim Menu As New ContextMenu

        ' Both items share one handler, which tells them apart only by their text.
        Menu.MenuItems.Add("Input 1", AddressOf InputMenu_Click)
        Menu.MenuItems.Add("Input 2", AddressOf InputMenu_Click)

        ' The current input is kept so the method can tell afterwards whether a click changed it.
        Dim SaveInput As String = wInput
        Menu.Show(Owner, New Point(X, Y))
        ' Lets a pending menu click be processed, so InputMenu_Click can update wInput before the
        ' menu is disposed and the values compared.
        Application.DoEvents()
        Menu.Dispose()

        ' Returns True only if the name actually differs; picking the already-selected input or
        ' dismissing the menu returns False.
        If SaveInput <> wInput Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub InputMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Assumes the sender is one of the menu items added above; the item's caption becomes the
        ' input name verbatim.
        wInput = CType(sender, MenuItem).Text
    End Sub

    Public Property Solo() As Boolean Implements iMidiChannel.Solo, iChannelCommonProperties.Solo
        Get
            Return wSolo
        End Get
        Set(ByVal Value As Boolean)
            ' Same pattern as Mute: UI refresh first, then a message so the project can apply solo
            ' across channels.
            wSolo = Value
            RaiseEvent UpdateProperties(Me)
            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelSoloChanged, Nothing, Nothing)
        End Set
    End Property


    Public Property TitleColorIndex() As Int32 Implements iMidiChannel.TitleColorIndex, iChannelCommonProperties.TitleColorIndex
        Get
            Return wTitleColorIndex
        End Get
        Set(ByVal value As Int32)
            wTitleColorIndex = value
        End Set
    End Property

    Public Property Volume() As Integer Implements iMidiChannel.Volume, iChannelCommonProperties.Volume
        Get
            Return wVolume
        End Get
        Set(ByVal Value As Integer)
            ' Passed through with no range check; the stored value and the engine value stay
            ' identical.
            wVolume = Value
            AudioEngineChannel.Volume = Value
        End Set
    End Property


    ''' <summary>
    ''' The setter discards its value, so this always reads True.
    ''' </summary>
    Public Property ShowInput() As Boolean Implements iMidiChannel.ShowInput
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property


    Public Property ShowRecordButton() As Boolean Implements iMidiChannel.ShowRecordButton
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property


    Public Property Velocity() As Integer Implements iMidiChannel.Velocity
        Get
            Return wVelocity
        End Get
        Set(ByVal Value As Integer)
            wVelocity = Value
            ' Turns the percentage into a multiplier: 80 gives 0.8 and 150 gives 1.5. The
            ' floating-point division keeps the fraction.
            AudioEngineChannel.VelocityFactor = Value / 100.0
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

    Public Property Transpose() As Integer Implements iMidiChannel.Transpose
        Get
            Return wTranspose
        End Get
        Set(ByVal Value As Integer)
            wTranspose = Value
            ' Forwarded unchanged to the engine, which applies the offset to this channel's notes.
            AudioEngineChannel.Transpose = Value
        End Set
    End Property

#End Region


    Public Sub SetHeight(ByVal NewHeight As Integer) Implements iMidiChannel.SetHeight
        ' Only stores the value; no Resize or refresh event is raised here, so callers must redraw
        ' themselves.
        wHeightPixels = NewHeight
    End Sub

    Public Overrides ReadOnly Property EventsObj() As Object
        Get
            ' Exposes the constructor-built event data to the base class as an untyped Object.
            Return AudioEngineEvents
        End Get
    End Property


    Public Property Selected() As Boolean Implements iMidiChannel.Selected, iChannelCommonProperties.Selected
        Get
            Return wSelected
        End Get
        Set(ByVal value As Boolean)
            ' Returning early on an unchanged value avoids a redundant redraw and a repeated
            ' ChannelSelected event.
            If wSelected = value Then Return
            Me.wSelected = value
            ' The track controller redraws before ChannelSelected listeners run, so they see the
            ' updated highlight.
            Project.RaiseEvent_RedrawTrackController(Me, Me.ID)
            RaiseEvent ChannelSelected(Me.ID)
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


    Public Property EditMode() As GFTrackEditSettingsCtrl.EditModeENUM Implements iMidiChannel.EditMode, iChannelCommonProperties.EditMode
        Get
            Return wEditMode
        End Get
        Set(ByVal value As GFTrackEditSettingsCtrl.EditModeENUM)
            wEditMode = value
        End Set
    End Property


    ''' <summary>
    ''' The automation with this ID, or Nothing.
    ''' </summary>
    Public Overrides Function GetAutomation(ByVal ID As Long) As AudioEngine.AutomationClass
        ' Linear scan; returns Nothing when the list is empty or no entry matches.
        For Each Auto As AudioEngine.AutomationClass In Automation
            If Auto.ID = ID Then Return Auto
        Next
        Return Nothing
    End Function

    Public ReadOnly Property AutomationInfo() As iAutomation Implements iMidiChannel.AutomationInfo
        Get
            Return iAutomationOBJ
        End Get
    End Property

    Public Sub ClearChannelSelection() Implements iMidiChannel.ClearChannelSelection
        ' Selection is cleared project-wide, not just on this channel.
        Project.Util.ClearChannelSelection()
    End Sub


    Public Sub TitleBarDoubleClick() Implements iMidiChannel.TitleBarDoubleClick

        ' InputBox returns an empty string on Cancel as well as on empty input; both leave the
        ' name untouched and record no undo step.
        Dim NewName As String = InputBox("New Name", "Change track name", ChannelName)
        If NewName = "" Then Exit Sub

        Dim Undo As New UndoClass("change track name", Me.ID, UndoState.UndoStateTypeENUM.ChannelSettings, 0)
        Dim State1 As New UndoState.ChannelPropertiesChange
        ' The state is captured before the rename so that undoing restores the old name; doing it
        ' after would save the new one.
        State1.SaveState(Project, Me.ID)
        Undo.States.Add(State1)

        ' Registered before the name changes, grouped under channel settings for this channel's
        ' ID.
        Project.Undo.AddUndo(Undo)

        ' Goes through the property so UpdateTitleBar fires, rather than writing the field
        ' directly.
        Me.ChannelName = NewName

        ' Asks the project to redraw this channel's controller after the rename.
        Project.RaiseEvent_RedrawTrackController(Me, Me.ID)

    End Sub


    Public Sub TitleBarRightClick() Implements iMidiChannel.TitleBarRightClick
        ' Forwards only the channel ID; listeners decide what menu to show.
        RaiseEvent TitleBar_RightClick(Me.ID)
    End Sub


    Private Sub MidiChannel_UpdateALL() Handles Me.UpdateALL

    End Sub

End Class
