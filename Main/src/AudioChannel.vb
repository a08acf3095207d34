' Keeps a mixer channel's settings in fields and mirrors each change into its engine node,
' AudioEngineChannel. Volume, trim, pan, routing, inserts and sends are all pushed to that node,
' and changes that rebuild routing stall the engine and resume it afterwards. Edits to the running
' insert chain or a send connector are made between LockChannel and UnlockChannel. Changes are
' reported outward through events such as UpdateProperties and UpdateAllInserts, and insert edits
' are recorded in Project.Undo before they happen. The channel's Type decides which engine list
' holds its node and whether a record button can show.
Option Explicit On
Imports AudioEngine
Imports System.Drawing
Imports Main.VstInstruments
Imports GUIControls
Imports Main.GlobalModule

Public Class AudioChannel
    Inherits ChannelParentClass
    Implements iAudioChannel, iChannelCommonProperties

#Region "declarations"
    'Used for the insert context menu
    Private Shared InsertContextMenu As New ContextMenu
    ''' <summary>
    ''' Written by InsertContextMenu_Click and read by ShowInsertContextMenu after the menu closes;
    ''' cleared to "" before each showing so that an old answer is never reused.
    ''' </summary>
    Private Shared InsertContextMenuAnswer As String

    ''' <summary>
    ''' HeightPixels is read-only, so this is the only way to change the stored height.
    ''' </summary>
    Public Sub SetHeight(ByVal NewHeight As Integer)
        wHeightPixels = NewHeight
    End Sub

    Public Enum AudioChannelType
        Input
        Output
        AuxiliarBus
        ''' <summary>
        ''' Aux is a second name for AuxiliarBus with the same value, so the two compare equal.
        ''' </summary>
        Aux = AuxiliarBus
        SubGroup
        Main
    End Enum

    Private wType As AudioChannelType
    Private wVolume As Double
    Private wTrim As Double
    Private wPan As Double
    Private wMute As Boolean
    Private wSolo As Boolean
    Private wRecord As Boolean
    Private wPhaseInvert As Boolean
    Private wMonitorInput As Boolean
    Private wChannelNumber As Integer

    ''' <summary>
    ''' The channel's mixer node in the engine, made by Project_Audio.Create_AE_AudioChannel when
    ''' the track is added.
    ''' </summary>
    Public AudioEngineChannel As AudioEngine.AudioChannel
    ''' <summary>
    ''' Event data built in the constructor from the engine sample rate and MIDI clock, and returned
    ''' through EventsObj.
    ''' </summary>
    Public AudioEngineEvents As AudioEngine.AudioEventsData
    ''' <summary>
    ''' When True, ShowRecordButton always reads False, whatever was stored.
    ''' </summary>
    Public IsMusicChannel As Boolean
    Public IsVideoAudio As Boolean
    ''' <summary>
    ''' RecorderID of the file writer that records this channel's input.
    ''' </summary>
    Public FileWriterID As Integer

#End Region
    Public Property Type() As AudioChannelType
        Get
            ' Returns the stored type only; the engine node is matched to it by the setter.
            Return wType
        End Get
        Set(ByVal value As AudioChannelType)
            ' An engine node made for another type (a loaded project adds each track as an input
            ' channel first) is replaced by one in the engine list of the new type.
            If AudioEngineChannel IsNot Nothing AndAlso value <> wType Then
                With Project.AudioEngine
                    ' The node is removed from all four engine lists because only the old type
                    ' says which one holds it, and removing it from a list that lacks it does
                    ' nothing.
                    .InputChannels.Remove(AudioEngineChannel)
                    .SubGroupsChannels.Remove(AudioEngineChannel)
                    .AuxiliarChannels.Remove(AudioEngineChannel)
                    .MainChannels.Remove(AudioEngineChannel)
                End With
                ' Set before Create_AE_AudioChannel is called, so the new node is made for the new
                ' type.
                wType = value
                AudioEngineChannel = Project.Audio.Create_AE_AudioChannel(Me)
            End If
            wType = value
            ' Only Input channels keep the record button; any other type clears it, and ShowInput
            ' then reads False too.
            If value <> AudioChannelType.Input Then ShowRecordButton = False
        End Set
    End Property
#Region "iAudioChannel interface"
#Region "Properties"
    Public Shadows Property AutomationMode() As iAudioChannelDefinitions.AutomationMode_Enum Implements iAudioChannel.AutomationMode
        Get
            Return wAutomationMode
        End Get
        Set(ByVal Value As iAudioChannelDefinitions.AutomationMode_Enum)
        End Set
    End Property

    Public ReadOnly Property AuxData(ByVal Index As Integer) As iAudioChannelDefinitions.AuxDataClass Implements iAudioChannel.AuxData
        Get
            Dim result As New iAudioChannelDefinitions.AuxDataClass
            result.AuxNumber = Sends(Index).AuxChannelNumber
            result.ID = Sends(Index).AuxID
            result.isPreFader = Sends(Index).IsPreFader
            result.Level = Sends(Index).Level
            result.Pan = Sends(Index).Pan
            result.Muted = Sends(Index).Muted
            ' The send's display name is the name of the aux channel it feeds, looked up by the
            ' send's AuxID.
            result.Name = Project.AudioChannel(CLng(result.ID)).ChannelName
            Return result
        End Get
    End Property

    Public Shadows Property ChannelName() As String Implements iAudioChannel.ChannelName, iChannelCommonProperties.ChannelName
        Get
            Return wChannelName
        End Get
        Set(ByVal value As String)
            wChannelName = value
            ' Only UpdateTitleBar is raised for a rename.
            RaiseEvent UpdateTitleBar(Me)
        End Set
    End Property

    Public Shadows Event ChanneNameChanged(ByVal Sender As AudioChannel)

#End Region
#Region "functions"
    ''' <summary>
    ''' Linear search of Sends by aux ID; returns the first match, or Nothing when this channel has
    ''' no send to that aux.
    ''' </summary>
    Public Function GetSend(ByVal AuxiliarID As Long) As SendClass
        For Each s As SendClass In Sends
            If s.AuxID = AuxiliarID Then Return s
        Next
        Return Nothing
    End Function

#End Region

#Region "properties"
    Public Shadows Property ChannelNumber() As Integer Implements iAudioChannel.ChannelNumber, iChannelCommonProperties.ChannelNumber
        Get
            Return wChannelNumber
        End Get

        Set(ByVal Value As Integer)
            wChannelNumber = Value
        End Set

    End Property


    Public Shadows Property Enabled() As Boolean Implements iAudioChannel.Enabled, iChannelCommonProperties.Enabled
        Get
            Return wEnabled
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Property OutputDeviceID() As Long
        Get
            Return Me.wOutputID
        End Get
        Set(ByVal Value As Long)
            Dim StallResult As ProjectClass.StallEngineResult
            Dim oldOutput As Long

            ' Routing is rebuilt only while the engine is stalled; if the stall fails, nothing
            ' changes and an exception is thrown.
            If Project.StallEngine(StallResult) Then
                oldOutput = wOutputID
                wOutputID = Value
                ' Outputs carrying SubgroupFlag point at another channel and are kept as given;
                ' only hardware outputs are checked.
                If (Me.wOutputID And Project_Audio.SubgroupFlag) = 0 Then
                    Dim NumID As Long = (Me.wOutputID And Project_Audio.IDMask)
                    ' An invalid hardware output falls back to device ID 1 and keeps only the
                    ' stereo bit of the request. For example, an invalid stereo request becomes 1
                    ' plus StereoFlag, and an invalid mono one becomes 1.
                    If Project_Audio.HardwareOutputIsValid(NumID) = False Then
                        Dim StereoBit As Long = (Me.wOutputID And Project_Audio.StereoFlag)
                        wOutputID = 1 + StereoBit
                    End If
                End If

                ' A Main fader gathers other channels, so the channels for its new output are
                ' routed to it. The channels of the output it left (oldOutput) are routed again so
                ' they do not stay attached to it.
                If Type = AudioChannelType.Main Then
                    Project.Audio.RouteChannelsToMainFader(Me)
                    Project.Audio.ReRouteChannels(oldOutput)
                Else
                    Project.Audio.RouteChannelToOutput(Me)
                End If

                ' Device routing is refreshed after any change, and then the engine resumes with
                ' the result of the stall.
                Project.Audio.RouteOutputsToDevice()
                Project.ResumeEngine(StallResult)
            Else
                Throw New Exception("Set OutputDeviceID - Error suspending engine")
            End If
        End Set
    End Property
    Public Property InputDeviceID() As Long
        Get
            Return Me.wInputID
        End Get
        Set(ByVal Value As Long)
            Dim StallResult As ProjectClass.StallEngineResult
            ' -1 means "no input". It is only stored: the engine is not stalled and the input is
            ' not rebuilt.
            If Value = -1 Then
                wInputID = Value
            Else
                ' The engine is stalled unless both the old and the new input are VST instrument
                ' inputs. A switch between instruments alone goes ahead without a stall.
                If (Me.wInputID And Project_Audio.VstInstrumentFlag) = 0 OrElse (Value And Project_Audio.VstInstrumentFlag) = 0 Then
                    If Not Project.StallEngine(StallResult) Then Throw New Exception("Set InputDeviceID - Error suspending engine")
                End If
                wInputID = Value
                ' The old input is cleared before the new one is set up, both by this channel's
                ' ID, so the channel never feeds two inputs.
                Project.Audio.ClearChannelInput(Me.ID)
                Project.Audio.SetupChannelInput(Me.ID)
                Project.ResumeEngine(StallResult)
                ' After choosing an instrument as input, the project may need to start or stop its
                ' idle processing.
                If (Me.wInputID And Project_Audio.VstInstrumentFlag) <> 0 Then
                    Project.StartStopIdleIfNecessary()
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Stored only. The value is passed to the input-device menu, but this setter does not touch
    ''' the engine.
    ''' </summary>
    Public Property InputDeviceVSTChannel() As Integer
        Get
            Return Me.wInputVSTChannel
        End Get
        Set(ByVal Value As Integer)
            Me.wInputVSTChannel = Value
        End Set
    End Property

	Public Property EventsColorRGB() As Integer Implements iAudioChannel.EventsColorRGB, iChannelCommonProperties.EventsColorRGB
		Get
			Return wEventsColorRGB
		End Get
		Set(ByVal Value As Integer)
			wEventsColorRGB = Value
		End Set
	End Property

	''' <summary>
	''' Shared colors, the same for every channel.
	''' </summary>
	Public Shared UIBackColor As Color
    Public Shared UIForeColor As Color

    Public ReadOnly Property HeightPixels() As Integer Implements iAudioChannel.HeightPixels, iChannelCommonProperties.HeightPixels
        Get
            Return wHeightPixels
        End Get
    End Property


    Public ReadOnly Property InputName() As String Implements iAudioChannel.InputName
        Get
            ' Display form of FullInputName, made by Project_Audio.FormatDeviceName.
            Return Project_Audio.FormatDeviceName(FullInputName)
        End Get
    End Property

    Public ReadOnly Property FullInputName() As String
        Get
            Dim vstID As Long
            ' With VstInstrumentFlag set, the masked ID is a VST instrument ID, and the name comes
            ' from the project's instrument list.
            If (wInputID And Project_Audio.VstInstrumentFlag) > 0 Then     'is VST channel
                vstID = wInputID And Project_Audio.IDMask
                For Each Inst As VstInstrument In Project.VSTi.VSTInstrumentList
                    If Inst.ID = vstID Then Return Inst.DisplayName
                Next
            Else
                Return Project.Audio.GetInputName(wInputID)
            End If
            ' Returned only when a VST input names an instrument that is no longer in the list.
            Return "-"
        End Get
    End Property

    Public ReadOnly Property InsertData(ByVal Index As Integer) As iAudioChannelDefinitions.InsertDataClass Implements iAudioChannel.InsertData
        Get
            Dim result As New iAudioChannelDefinitions.InsertDataClass
            Dim FxList As List(Of VSTFx) = Me.AudioEngineChannel.FXList
            ' An index past the end of the engine's insert list throws here; a negative index
            ' fails in the list indexer instead.
            If Index > FxList.Count - 1 Then Throw New Exception("Audiochannel::InsertData - Invalid Insert index")

            result.ID = FxList(Index).ObjectID
            ' InsertNumber is the position in the chain, which ChangeInsertSettings later uses to
            ' reorder.
            result.InsertNumber = Index
            result.Bypass = FxList(Index).Bypass
            result.Name = FxList(Index).DisplayName

            FxList = Nothing
            Return result
        End Get
    End Property

    Public Shadows Property MonitorInput() As Boolean Implements iAudioChannel.MonitorInput, iChannelCommonProperties.RecordMonitor
        Get
            Return wMonitorInput
        End Get
        Set(ByVal Value As Boolean)
            wMonitorInput = Value
            ' Sent straight to the engine node, so a channel without one fails here.
            Me.AudioEngineChannel.MonitorInput = Value
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Public Shadows Property Mute() As Boolean Implements iAudioChannel.Mute, iChannelCommonProperties.Mute
        Get
            Return Me.wMute
        End Get
        Set(ByVal Value As Boolean)
            wMute = Value
            ' Mute is worked out for all channels together, taking into account solo, whether the
            ' project is recording or playing, and the record mode.
            Project.Util.UpdateChannelsMute(Project.IsRecording, Project.IsPlaying, Project.Settings.RecordMode)

            RaiseEvent UpdateProperties(Me)
            ' Project-level listeners are told separately from the UI's UpdateProperties.
            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelMuteChanged, Nothing, Nothing)
        End Set
    End Property

    Public ReadOnly Property OutputName() As String Implements iAudioChannel.OutputName
        Get
            Return Project_Audio.FormatDeviceName(FullOutputName)
        End Get
    End Property

    Public ReadOnly Property FullOutputName() As String
        Get
            Dim channelID As Long
            ' With SubgroupFlag set, the output is another channel (a subgroup or main), named
            ' after that channel.
            If (wOutputID And Project_Audio.SubgroupFlag) > 0 Then     'is Channel ID
                channelID = (wOutputID And Project_Audio.IDMask)
                Return Project.AudioChannel(channelID).ChannelName
            Else
                ' A hardware output is named only if the engine still knows its device. Otherwise
                ' "-" is returned.
                If AE_Util.GetDeviceFromID(wOutputID And Project_Audio.IDMask) IsNot Nothing Then
                    Return Project.Audio.GetOutputName(wOutputID)
                End If
            End If
            Return "-"
        End Get
    End Property

    Public Shadows Property Pan() As Double Implements iAudioChannel.Pan, iChannelCommonProperties.Pan
        Get
            ' While Pan automation exists, the stored wPan is not read back: playback reads the
            ' curve at the current beat, and when stopped Points(1) is used. The converted value
            ' is negated in both cases.
            If pvHasAutomation(AutomationClass.AutomationType_ENUM.Pan) Then
                Dim Automation As AutomationClass = pvGetAutomation(AutomationClass.AutomationType_ENUM.Pan)
                If Project.IsPlayingOrRecording Then
                    Dim AutoValue As Double = Automation.GetValueAtPosition(AE.PlaybackBeatPos)
                    Return -(Project.Edit.Automation.Audio_AutomationToValue(AutomationClass.AutomationType_ENUM.Pan, AutoValue))
                Else
                    Return -(Project.Edit.Automation.Audio_AutomationToValue(AutomationClass.AutomationType_ENUM.Pan, Automation.Points(1).Value))
                End If
            Else
                Return wPan
            End If
        End Get
        Set(ByVal Value As Double)
            ' The setter updates the engine and wPan but not the automation, so with Pan
            ' automation present the getter keeps returning the automated value.
            Me.AudioEngineChannel.Pan = Value
            wPan = Value
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Public Shadows Property PhaseInvert() As Boolean Implements iAudioChannel.PhaseInvert
        Get
            Return wPhaseInvert
        End Get
        Set(ByVal Value As Boolean)
            wPhaseInvert = Value
            ' The UI is told before the engine node is updated.
            RaiseEvent UpdateProperties(Me)
            Me.AudioEngineChannel.PhaseInvert = Value
        End Set
    End Property


    Public Shadows Property Record() As Boolean Implements iAudioChannel.Record, iChannelCommonProperties.Record
        Get
            Return Me.wRecord
        End Get
        Set(ByVal Value As Boolean)
            ' Ignored while playing or recording, so record-arm cannot change during a take.
            If Not (Project.IsPlayingOrRecording) Then
                ' The input is reset to the default input from GlobalSettings whenever it differs,
                ' whether arming or disarming.
                Dim newID As Long = Project.Audio.GetInputDeviceID_by_Name(GlobalSettings.Engine.DefaultInput)

                'set default input device
                If InputDeviceID <> newID Then InputDeviceID = newID
                If Value Then
                    ' If no default input is found, the input has already been set to -1, and
                    ' arming stops with a message. wRecord stays unchanged.
                    If newID = -1L Then
                        MsgBox("Please select an input using the Options->Input menu", MsgBoxStyle.Exclamation, Nothing)
                        Return
                    End If
                End If

                ' Only one channel can be armed: every other armed channel is disarmed through its
                ' own setter, which also raises its events.
                For Each chn As AudioChannel In Project.AudioChannels
                    If chn IsNot Me Then
                        If chn.Record Then chn.Record = False
                    End If
                Next
                wRecord = Value
                RaiseEvent UpdateProperties(Me)
                Project.StartStopIdleIfNecessary()

                ' Arming or disarming always turns off the VU meter's always-show-output mode.
                Me.VU_Meter_AlwaysOutputMode = False
            End If
        End Set
    End Property

    Public Shadows Event Resize As iAudioChannel.ResizeEventHandler Implements iAudioChannel.Resize


#End Region

#Region "functions"
    Public Sub ShowInsertGUI(ByVal ID As Object) Implements iAudioChannel.ShowInsertGUI
        ' The ID arrives as Object and is converted to the insert's ObjectID; the editor opens for
        ' the matching insert, with the main form as owner.
        Dim VSTID As Long = CLng(ID)
        For Each VST As VSTFx In AudioEngineChannel.FXList
            If VST.ObjectID = VSTID Then VST.ShowEditor(frmMainObj, frmMainObj)
        Next
    End Sub
#End Region

#Region "properties"
    Public Property Solo() As Boolean Implements iAudioChannel.Solo, iChannelCommonProperties.Solo
        Get
            Return Me.wSolo
        End Get
        Set(ByVal value As Boolean)
            wSolo = value
            ' Main and SubGroup channels pass solo on to the channels that feed them. A SubGroup
            ' matches channels whose masked output is its own ID. A Main matches channels sharing
            ' its own masked output ID.
            If Type = AudioChannelType.Main OrElse Type = AudioChannelType.SubGroup Then
                Dim mychnID As Long = ID
                If Type = AudioChannelType.Main Then
                    mychnID = OutputDeviceID And Project_Audio.IDMask
                End If
                For Each chn As AudioChannel In Project.AudioChannels
                    If chn.ID <> ID Then
                        If (chn.OutputDeviceID And Project_Audio.IDMask) = mychnID Then
                            ' The setter is called, not the field, so solo spreads down a chain.
                            ' For example, soloing a subgroup solos a second subgroup routed into
                            ' it, and that one solos its own sources.
                            chn.Solo = value
                        End If
                    End If
                Next
            End If
            ' Mute state is recomputed for all channels after solo changes, because soloing one
            ' channel silences others.
            Project.Util.UpdateChannelsMute(Project.IsRecording, Project.IsPlaying, Project.Settings.RecordMode)
            RaiseEvent UpdateProperties(Me)
            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelSoloChanged, Nothing, Nothing)
        End Set
    End Property

    Public Property TitleColorIndex() As Integer Implements iAudioChannel.TitleColorIndex, iChannelCommonProperties.TitleColorIndex
        Get
            Return wTitleColorIndex
        End Get
        Set(ByVal Value As Integer)
            wTitleColorIndex = Value
        End Set
    End Property

    Public ReadOnly Property TotalAux() As Integer Implements iAudioChannel.TotalAux
        Get
            ' Count of sends, in the same order as the indexes AuxData(Index) accepts.
            Return Me.Sends.Count
        End Get
    End Property

    Public ReadOnly Property TotalInserts() As Integer Implements iAudioChannel.TotalInserts
        Get
            Return Me.AudioEngineChannel.FXList.Count
        End Get
    End Property

    Public Shadows Property Trim() As Double Implements iAudioChannel.Trim
        Get
            ' Works like Pan: the curve at playback position while playing, Points(1) when
            ' stopped, and wTrim only when no Trim automation exists. Unlike Pan, the value is not
            ' negated.
            If pvHasAutomation(AutomationClass.AutomationType_ENUM.Trim) Then
                Dim Automation As AutomationClass = pvGetAutomation(AutomationClass.AutomationType_ENUM.Trim)
                If Project.IsPlayingOrRecording Then
                    Dim AutoValue As Double = Automation.GetValueAtPosition(AE.PlaybackBeatPos)
                    Return Project.Edit.Automation.Audio_AutomationToValue(AutomationClass.AutomationType_ENUM.Trim, AutoValue)
                Else
                    Return Project.Edit.Automation.Audio_AutomationToValue(AutomationClass.AutomationType_ENUM.Trim, Automation.Points(1).Value)
                End If
            Else
                Return wTrim
            End If
        End Get
        Set(ByVal Value As Double)
            ' Unlike Volume and Pan, this setter raises no UpdateProperties.
            Me.AudioEngineChannel.Trim = Value
            wTrim = Value
        End Set
    End Property

    Public Shadows Property Volume() As Double Implements iAudioChannel.Volume
        Get
            ' With Volume automation present, the curve decides the value: at the playback beat
            ' while playing, from Points(1) when stopped. wVolume is returned only without Volume
            ' automation.
            If pvHasAutomation(AutomationClass.AutomationType_ENUM.Volume) Then
                Dim Automation As AutomationClass = pvGetAutomation(AutomationClass.AutomationType_ENUM.Volume)
                If Project.IsPlayingOrRecording Then
                    Dim AutoValue As Double = Automation.GetValueAtPosition(AE.PlaybackBeatPos)
                    Return Project.Edit.Automation.Audio_AutomationToValue(AutomationClass.AutomationType_ENUM.Volume, AutoValue)
                Else
                    Return Project.Edit.Automation.Audio_AutomationToValue(AutomationClass.AutomationType_ENUM.Volume, Automation.Points(1).Value)
                End If
            Else
                Return wVolume
            End If
        End Get
        Set(ByVal Value As Double)
            ' The engine gets the new value at once. While automation exists, the getter still
            ' reports the automated value.
            Me.AudioEngineChannel.Volume = Value
            wVolume = Value
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property


    ''' <summary>
    ''' True when at least one automation of this type exists. pvGetAutomation returns the first of
    ''' them.
    ''' </summary>
    Private Function pvHasAutomation(ByVal AutomationType As AutomationClass.AutomationType_ENUM) As Boolean
        For Each Automation As AutomationClass In Me.Automation
            If Automation.AutomationType = AutomationType Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The automation with this ID, or Nothing.
    ''' </summary>
    Public Overrides Function GetAutomation(ByVal ID As Long) As AutomationClass
        For Each Automation As AutomationClass In Me.Automation
            If Automation.ID = ID Then Return Automation
        Next
        Return Nothing
    End Function

    Private Function pvGetAutomation(ByVal AutomationType As AutomationClass.AutomationType_ENUM) As AutomationClass
        For Each Automation As AutomationClass In Me.Automation
            If Automation.AutomationType = AutomationType Then Return Automation
        Next
        Return Nothing
    End Function

#End Region
#End Region

    Public Function ChangeAuxSettings(ByVal AuxID As Object, ByVal NewData As iAudioChannelDefinitions.AuxDataClass) As Boolean Implements iAudioChannel.ChangeAuxSettings
        Dim intlID As Long = CLng(AuxID)
        Dim auxCh As SendClass = Nothing
        ' Each non-matching send resets auxCh to Nothing, so after the loop auxCh is either the
        ' matching send or Nothing.
        For i As Integer = 0 To Sends.Count - 1
            auxCh = Sends(i)
            If auxCh.AuxID = intlID Then Exit For
            auxCh = Nothing
        Next

        If auxCh IsNot Nothing Then
            ' The connector that carries this channel's signal into the aux. The False argument
            ' differs from the True used in ShowAuxWorkAreaContextMenu, where a send is first
            ' added.
            Dim auxToChConnector As InternalConnector = Project.Audio.GetAuxiliarConnector(Me, intlID, False)

            'SAVE PARAMETERS
            auxCh.Level = NewData.Level
            auxCh.Pan = NewData.Pan
            auxCh.Muted = NewData.Muted
            ' Mute is stored on both the send and the live connector, so the saved settings and
            ' what is heard agree.
            auxToChConnector.Muted = NewData.Muted

            'uptate connector 
            auxToChConnector.Trim = auxCh.Level
            auxToChConnector.Pan = NewData.Pan

            'checks if must change send from PreFader to PostFader
            If auxCh.IsPreFader <> NewData.isPreFader Then
                'changes the send from PreFader to PostFader or viceversa
                auxToChConnector.LockChannel()
                auxCh.IsPreFader = NewData.isPreFader
                If auxCh.IsPreFader Then
                    ' Pre-fader sends take the node's Out_PreFader tap. Post-fader sends take the
                    ' node itself, after the fader.
                    auxToChConnector.InputObj = Me.AudioEngineChannel.Out_PreFader
                Else
                    auxToChConnector.InputObj = Me.AudioEngineChannel
                End If

                auxToChConnector.UnlockChannel()
            End If

        End If
        ' False means this channel has no send to that aux, and nothing was changed.
        Return auxCh IsNot Nothing
    End Function

#Region "GUI requested functions"
	Public Function ShowInputDeviceMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iAudioChannel.ShowInputDeviceMenu
		Dim result As Long
		' Refused during recording. The menu returns -1 when nothing was chosen.
		If Project.IsRecording = True Then Return False
		result = Project.Audio.ShowInputDevicesMenu(wInputID, wInputVSTChannel, OwnerCtrl, X, Y)
		If result <> -1 Then
			' Assigned through the InputDeviceID setter, so the engine input is rebuilt.
			InputDeviceID = result
			Return True
		End If
		Return False

	End Function

	Public Function ShowOutputDeviceMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iAudioChannel.ShowOutputDeviceMenu
		Dim result As Long
		If Project.IsRecording = True Then Return False
		' The last two arguments tell the menu whether this is a Main fader and whether the
		' channel is a non-Input type.
		result = Project.Audio.ShowOutputDevicesMenu(wOutputID, OwnerCtrl, X, Y, (Type = AudioChannelType.Main), Not Type = AudioChannelType.Input)
		If result <> -1 Then
			' Each output can have only one Main fader, so a taken output is refused with a
			' message and the routing stays as it was.
			If Type = AudioChannelType.Main AndAlso Not Project.Audio.ValidMainFaderOutput(result) Then
				MsgBox("Selected output already has a Main fader assigned to it", MsgBoxStyle.OkOnly, "Easy audio mixer")
				Return False
			Else
				OutputDeviceID = result
			End If
			Return True
		End If
		Return False

	End Function


	''' <summary>
	''' Overload by aux ID: finds the send's position and reads it through AuxData(Index), since i
	''' is an Integer. Returns Nothing when no send matches.
	''' </summary>
	Public ReadOnly Property AuxData(ByVal ID As Object) As iAudioChannelDefinitions.AuxDataClass Implements iAudioChannel.AuxData
		Get
			Dim intlID As Long = CLng(ID)
			For i As Integer = 0 To Sends.Count - 1
				Dim auxCh As SendClass = Sends(i)
				If auxCh.AuxID = intlID Then
					Return AuxData(i)
				End If
			Next
			Return Nothing
		End Get
	End Property

#End Region

#Region "AudioChannel events"

	Public Event UpdateAllAux(ByVal Sender As Object) Implements iAudioChannel.UpdateAllAux
    Public Event UpdateAllInserts(ByVal Sender As Object) Implements iAudioChannel.UpdateAllInserts
    Public Event UpdateAux As iAudioChannel.UpdateAuxEventHandler Implements iAudioChannel.UpdateAux
    Public Event UpdateInsert(ByVal Sender As Object, ByVal ID As Object) Implements iAudioChannel.UpdateInsert
    Public Event UpdateProperties(ByVal Sender As Object) Implements iAudioChannel.UpdateProperties
    Public Event UpdateALL As iAudioChannel.UpdateALLEventHandler Implements iAudioChannel.UpdateALL
    Public Event UpdateTitleBar(ByVal Sender As Object) Implements iAudioChannel.UpdateTitleBar

    Public Event StartPlayback() Implements iAudioChannel.StartPlayback
    Public Event StopPlayback() Implements iAudioChannel.StopPlayback
    Public Event UpdateAutomatedProperties(ByVal Sender As Object) Implements iAudioChannel.UpdateAutomatedProperties

#End Region

    Public Function ChangeInsertSettings(ByVal InsertList As List(Of iAudioChannelDefinitions.InsertDataClass)) As Boolean Implements iAudioChannel.ChangeInsertSettings
        Dim orderedList As New List(Of VSTFx)
        ' VB array bounds are inclusive, so the array has Count+1 slots, indexed 0 to Count. An
        ' InsertNumber above Count fails here.
        Dim tmpVst(AudioEngineChannel.FXList.Count) As VSTFx
        ' Each entry puts the insert with its ID at slot InsertNumber and sets its bypass. Entries
        ' naming an unknown ID are skipped, and an entry using an already filled slot replaces
        ' what was there.
        For Each tmpData As iAudioChannelDefinitions.InsertDataClass In InsertList
            Dim vst As VSTFx = Nothing
            For Each tmp As VSTFx In Me.AudioEngineChannel.FXList
                If tmp.ObjectID = tmpData.ID Then
                    vst = tmp
                    Exit For
                End If
            Next
            If vst IsNot Nothing Then
                'move the vst and set the settings
                tmpVst(tmpData.InsertNumber) = vst
                vst.Bypass = tmpData.Bypass
            End If
        Next

        ' Empty slots are skipped, so gaps close up. For example, slots {0: A, 2: B} give the
        ' chain A, B. Inserts not named in InsertList are left out of the new chain.
        For i As Integer = 0 To AudioEngineChannel.FXList.Count
            If tmpVst(i) IsNot Nothing Then
                orderedList.Add(tmpVst(i))
            End If
        Next

        AudioEngineChannel.LockChannel()
        ' The whole list is swapped in one step while the channel is locked.
        AudioEngineChannel.FXList = orderedList
        AudioEngineChannel.UnlockChannel()

        Return True
    End Function

#Region "Insert"
    Public Sub ShowInsertContextMenu(ByVal ID As Object, ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) Implements iAudioChannel.ShowInsertContextMenu
        InsertContextMenuAnswer = ""

        ' The shared menu's click handler writes InsertContextMenuAnswer. DoEvents lets a pending
        ' click be handled before the answer is read.
        InsertContextMenu.Show(OwnerCtrl, New Point(X, Y))
        Application.DoEvents()
        If InsertContextMenuAnswer <> "" Then
            ' The "Remove" item has no Tag, so its Text is the answer, and the text comparison
            ' ignores case.
            If StrComp(InsertContextMenuAnswer, "remove", CompareMethod.Text) = 0 Then
                RemoveInsert(ID)
            End If
        End If
    End Sub

    Private Shared Sub InsertContextMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim mnuItem As MenuItem = CType(sender, MenuItem)
        ' An item's Tag, when set, is used as its answer instead of its Text.
        If mnuItem.Tag Is Nothing Then
            InsertContextMenuAnswer = mnuItem.Text
        Else
            InsertContextMenuAnswer = CStr(mnuItem.Tag)
        End If
    End Sub

    Public Sub RemoveInsert(ByVal ID As Object) Implements iAudioChannel.RemoveInsert
        ' The undo state, including VST data, is saved before any search, so an undo step is added
        ' even when no insert has this ID.
        Dim Undo As New UndoClass("remove insert", Me.ID, UndoState.UndoStateTypeENUM.FxList, 0)
        Dim FxList As New UndoState.FxListPlusVSTData
        FxList.ChannelID = Me.ID
        FxList.UndoFolder = Project.Paths.UndoPath
        FxList.UndoType = UndoState.UndoStateTypeENUM.FxList
        FxList.SaveState(Project, Me.ID)
        Undo.States.Add(FxList)
        Project.Undo.AddUndo(Undo)

        For Each FX As VSTFx In AudioEngineChannel.FXList
            If FX.ObjectID = ID Then
                ' Only the list change is made under lock; the removed plugin is freed after
                ' unlocking.
                AudioEngineChannel.LockChannel()
                AudioEngineChannel.FXList.Remove(FX)
                AudioEngineChannel.UnlockChannel()
                FX.Free(False)
                Exit For
            End If
        Next
        RaiseEvent UpdateAllInserts(Me)
    End Sub

    Public Sub Util_RemoveVSTofType(ByVal dllName As String)
        Dim found As Boolean = False
        Dim removed As Boolean
        Do
            removed = False
            ' Removing while a For Each is enumerating a List invalidates the enumerator, so the
            ' scan stops after each removal and starts again. The outer loop ends after a pass
            ' that removes nothing.
            For Each fx In AudioEngineChannel.FXList
                If StrComp(fx.Info.dllPath, dllName, CompareMethod.Text) = 0 Then
                    AudioEngineChannel.LockChannel()
                    AudioEngineChannel.FXList.Remove(fx)
                    AudioEngineChannel.UnlockChannel()
                    fx.Free(False)
                    found = True
                    removed = True
                    Exit For

                End If
            Next
        Loop Until removed = False
        ' The UI is told only if something was removed.
        If found Then RaiseEvent UpdateAllInserts(Me)
    End Sub

    Private Function Util_CopyVST(ByVal SrcChnID As Long, ByVal SrcVstID As Long) As Boolean
        Dim srcChn As AudioChannel = Project.AudioChannel(SrcChnID)
        Dim FX As VSTFx = Project.Util.GetChannelVST(srcChn, SrcVstID)
        Dim dllPath As String = FX.Info.dllPath
        ' The source plugin's state goes through a temp file: it is saved from the source, a new
        ' instance is loaded from the same DLL, and the state is loaded into it.
        Dim statusFile As String = Project.Paths.GetTempPath() & "\Copyvst.dat"

        If FX.Program_SaveToFile(statusFile) = False Then Return False
        Dim newVSTfx As VSTFx = VSTManager.GetVSTObj(dllPath, AE.SampleRate, Project.AudioEngine.MidiClock)
        If newVSTfx.LoadVST(dllPath) Then
            ' The copy joins this channel's chain before its state is loaded, without opening an
            ' editor.
            AddVstToChannel(newVSTfx, dllPath, False)
            If newVSTfx.Program_LoadFromFile(statusFile) = False Then
                ' A failed state load only shows a message. The function still returns True with
                ' the plugin in default state.
                MsgBox("Error loading vst status: " & vbCrLf & dllPath)
            End If
        Else
            MsgBox("Error loading vst: " & vbCrLf & dllPath)
            Return False
        End If
        Return True
    End Function

    Public Shadows Sub ShowInsertWorkAreaContextMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) Implements iAudioChannel.ShowInsertWorkAreaContextMenu
        ' The menu returns a string: "" for nothing chosen, a copy command marked ":copy:" or
        ' ":copyall:", or otherwise a plugin DLL path.
        Dim result As String = VSTManager.ShowVSTFxMenu(OwnerCtrl, X, Y, Me.Project, Me.ID)

        If result <> "" Then
            If result.Contains(":copy:") Or result.Contains(":copyall:") Then
                Dim list() As String = Split(result, ":")
                ' The last ':'-separated field names the source: a channel ID for copyall, or
                ' channel-insert for copy. For example, a last field of 12-5 copies insert 5 of
                ' channel 12.
                Dim channelID As String = list(list.GetUpperBound(0))
                If result.Contains(":copyall:") Then
                    Dim Temp As String = Project.Paths.GetTempPath()
                    If Temp = "" Then
                        MsgBox("Error copying inserts. Can't create temp folder", MsgBoxStyle.Exclamation, Nothing)
                    Else
                        Temp &= "\copyFX"
                        ' Copy-all saves the source channel's whole chain to a temp folder and
                        ' loads it into this channel; if either step fails, an error message is
                        ' shown.
                        If Project.Util.SaveChannelFX(CLng(channelID), Temp) AndAlso Project.Util.LoadChannelFX(ID, Temp) Then

                        Else
                            MsgBox("Error copying inserts")
                        End If
                    End If

                Else
                    Dim listdata() As String = Split(channelID, "-")
                    Util_CopyVST(CLng(listdata(0)), CLng(listdata(1)))
                End If

            Else
                Dim FX As VSTFx = VSTManager.GetVSTObj(result, AE.SampleRate, Project.AudioEngine.MidiClock)
                If FX.LoadVST(result) Then
                    ' The undo state is saved only after the plugin loads, using DataStoreMode 2,
                    ' so the VST data is stored as well.
                    SaveUndoState("Add insert", UndoStateTypeENUM.FxList, 0, 2, True)
                    AddVstToChannel(FX, result, True)
                    RaiseEvent UpdateAllInserts(Me)
                Else
                    MsgBox("Error loading vst: " & vbCrLf & result, MsgBoxStyle.Critical, "Error")
                End If
            End If
        End If
    End Sub

    Public Sub AddVstToChannel(ByVal vst As VSTFx, ByVal vstPath As String, ByVal ShowEditor As Boolean)
        Dim vstInfo As VSTManager.VstInfo = VSTManager.GetVstInfo(vstPath)
        vst.workMode = VSTFx.workMode_Enum.ChannelFX

        ' With the engine running, the plugin is wired to this node and initialized with the
        ' current buffer size and sample rate under lock. With the engine stopped, it is only
        ' appended.
        If Project.AudioEngine.IsRunning Then
            AudioEngineChannel.LockChannel()
            vst.InputObj = Me.AudioEngineChannel
            vst.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)
            AudioEngineChannel.FXList.Add(vst)
            AudioEngineChannel.UnlockChannel()
        Else
            AudioEngineChannel.FXList.Add(vst)
        End If
        ' Name and preset path come from VSTManager's info for the DLL path, not from the
        ' instance.
        vst.DisplayName = vstInfo.DisplayName
        VSTManager.SetupVSTPresetsPath(vst, vstInfo)
        If ShowEditor Then
            vst.ShowEditor(frmMainObj, frmMainObj)
        End If
        ' Subscribes to bypass changes so the UI is told about that insert alone.
        Me.util_AddVstEvents(vst)
        RaiseEvent UpdateAllInserts(Me)
    End Sub

    Public Sub util_AddVstEvents(ByVal vst As VSTFx)
        AddHandler vst.BypassChanged, AddressOf evVST_BypassChanged
    End Sub

    Private Sub evVST_BypassChanged(ByVal Sender As VSTFx)
        RaiseEvent UpdateInsert(Me, Sender.ObjectID)
    End Sub

    ''' <summary>
    ''' First insert whose DLL path matches, ignoring case, or Nothing.
    ''' </summary>
    Public Function util_GetVSTByName(ByVal DllName As String) As VSTFx
        For Each fx As VSTFx In Me.AudioEngineChannel.FXList
            If StrComp(fx.Info.dllPath, DllName, CompareMethod.Text) = 0 Then
                Return fx
            End If
        Next
        Return Nothing
    End Function


#End Region

#Region "New"
    Public Sub New(ByVal Project As ProjectClass)
        MyBase.New()
        Me.Project = Project
        ' The ID comes from the project's IDCounter. The engine node is not made here;
        ' Project_Audio.Create_AE_AudioChannel makes it later.
        Me.ID = Project.IDCounter
        AudioEngineEvents = New AudioEngine.AudioEventsData(AE.SampleRate, Project.AudioEngine.MidiClock)
        ' The default event color is DodgerBlue shifted by Util.AddRGB with the offsets 0, -10 and
        ' -30.
        wEventsColorRGB = Util.AddRGB(Color.DodgerBlue, 0, -10, -30).ToArgb
    End Sub

    Shared Sub New()
        ' Runs once for the class, so the shared menu holds a single "Remove" item, whatever the
        ' number of channels.
        InsertContextMenu.MenuItems.Add("Remove", AddressOf InsertContextMenu_Click)
    End Sub
#End Region

#Region "Properties"
    Private wShowInput As Boolean
    Public Property ShowInput() As Boolean Implements iAudioChannel.ShowInput
        Get
            ' Input shows only when requested and the record button is allowed, so it is hidden on
            ' music channels and on non-Input types.
            Return wShowInput And ShowRecordButton
        End Get
        Set(ByVal Value As Boolean)
            wShowInput = Value
        End Set
    End Property

    Private wShowRecordButton As Boolean
    Public Property ShowRecordButton() As Boolean Implements iAudioChannel.ShowRecordButton
        Get
            If IsMusicChannel Then Return False
            Return wShowRecordButton
        End Get
        Set(ByVal Value As Boolean)
            wShowRecordButton = Value
        End Set
    End Property

    Public Overrides ReadOnly Property EventsObj() As Object
        Get
            Return AudioEngineEvents
        End Get
    End Property

#End Region

#Region "functions"
    Public Sub ShowAuxWorkAreaContextMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) Implements iAudioChannel.ShowAuxWorkAreaContextMenu
        ' The project-level answer is cleared first. After the menu and DoEvents, a non-empty
        ' answer is read as the aux ID to send to.
        Project.Audio.AuxWorkAreaContextMenuAnswer = ""
        Project.Audio.ShowAuxWorkAreaContextMenu(OwnerCtrl, X, Y)
        Application.DoEvents()
        If Project.Audio.AuxWorkAreaContextMenuAnswer <> "" Then
            Dim Send As New SendClass(Project)
            Send.AuxID = CLng(Project.Audio.AuxWorkAreaContextMenuAnswer)
            ' A send is added even if this channel already sends to that aux; the list is then
            ' sorted by SendClass's own ordering.
            Sends.Add(Send)

            Sends.Sort()
            RaiseEvent UpdateAllAux(Me)
            ' The send connector is requested only after the UI has been told about the new send.
            Project.Audio.GetAuxiliarConnector(Me, Send.AuxID, True)
        End If
    End Sub
#End Region

#Region "Properties"
    Private wSelected As Boolean

    Public Property Selected() As Boolean Implements iAudioChannel.Selected, iChannelCommonProperties.Selected
        Get
            Return wSelected
        End Get
        Set(ByVal value As Boolean)
            ' Events are raised only on an actual change, so setting the same value does not
            ' redraw.
            If wSelected <> value Then
                wSelected = value
                Project.RaiseEvent_RedrawTrackController(Me, Me.ID)
                RaiseEvent ChannelSelected(Me.ID)
            End If
        End Set
    End Property
    Public Event ChannelSelected(ByVal ID As Long)
    Public Shadows Event MsgToProject(ByVal Sender As AudioChannel, ByVal MsgID As MsgToProjectENUM, ByVal Data As Object, ByVal Data2 As Object)
#End Region

#Region "functions"
    Public Sub RaiseEvent_UpdateProperties()
        RaiseEvent UpdateProperties(Me)
    End Sub

    Public Sub RaiseEvent_UpdateAllAux()
        RaiseEvent UpdateAllAux(Me)
    End Sub

    Public Sub RaiseEvent_UpdateAllInserts()
        RaiseEvent UpdateAllInserts(Me)
    End Sub

    Public Sub RaiseEvent_StartPlayback()
        RaiseEvent StartPlayback()
    End Sub

    Public Sub RaiseEvent_StopPlayback()
        RaiseEvent StopPlayback()
    End Sub

#End Region

#Region "Undo"
    Public Sub SaveUndoState(ByVal Title As String, ByVal UndoType As UndoStateTypeENUM, ByVal TypeID As Integer, ByVal DataStoreMode As Integer, ByVal ForceUndo As Boolean) Implements iAudioChannel.SaveUndoState
        ' Unless forced, Project.Undo decides whether this change needs a new undo step for this
        ' channel, type and TypeID.
        If ForceUndo = False AndAlso Project.Undo.ShouldAddUndo(Me.ID, UndoType, TypeID) = False Then Exit Sub

        Dim tmpUndo As New UndoClass(Title, Me.ID, UndoType, TypeID)
        Select Case UndoType
            Case UndoStateTypeENUM.SignalSettings
                Dim ChannelProperties As New UndoState.ChannelSignalSettings
                ChannelProperties.SaveState(Project, ID)
                tmpUndo.States.Add(ChannelProperties)

            Case UndoStateTypeENUM.FxList
                ' DataStoreMode 1 stores only the insert list. Any other mode also stores the VST
                ' data in the undo folder.
                If DataStoreMode = 1 Then
                    Dim FxList As New UndoState.FxList
                    FxList.ChannelID = Me.ID
                    FxList.UndoType = UndoState.UndoStateTypeENUM.FxList
                    FxList.SaveState(Project, Me.ID)
                    tmpUndo.States.Add(FxList)
                Else
                    Dim FxList As New UndoState.FxListPlusVSTData
                    FxList.UndoFolder = Project.Paths.UndoPath
                    FxList.ChannelID = Me.ID
                    FxList.UndoType = UndoState.UndoStateTypeENUM.FxList
                    FxList.SaveState(Project, Me.ID)
                    tmpUndo.States.Add(FxList)
                End If
        End Select
        ' An UndoType other than SignalSettings or FxList still adds an undo step, with no states
        ' in it.
        Project.Undo.AddUndo(tmpUndo)
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property ShowAutomationButton() As Boolean Implements iAudioChannel.ShowAutomationButton
        Get
            Return False
        End Get
    End Property


    Public Shadows ReadOnly Property ShowPhaseButton() As Boolean Implements iAudioChannel.ShowPhaseButton
        Get
            Return False
        End Get
    End Property


    Private wEditMode As GFTrackEditSettingsCtrl.EditModeENUM = GFTrackEditSettingsCtrl.EditModeENUM.All
    Public Property EditMode() As GFTrackEditSettingsCtrl.EditModeENUM Implements iAudioChannel.EditMode, iChannelCommonProperties.EditMode
        Get
            Return wEditMode
        End Get
        Set(ByVal Value As GFTrackEditSettingsCtrl.EditModeENUM)
            wEditMode = Value
        End Set
    End Property

    Public ReadOnly Property AutomationInfo() As iAutomation Implements iAudioChannel.AutomationInfo
        Get
            Return iAutomationOBJ
        End Get
    End Property

    ''' <summary>
    ''' Made when the channel is constructed, wrapping this channel, and returned by AutomationInfo.
    ''' </summary>
    Private ReadOnly _
         iAutomationOBJ As New AudioChannel_iAutomation(Me)

    Public Automation As New List(Of AutomationClass)
    Public Sends As New List(Of SendClass)
    ''' <summary>
    ''' -1 marks no input; InputDeviceID treats this value specially.
    ''' </summary>
    Private wInputID As Long = -1
    Private wInputVSTChannel As Integer = 0
    Private wOutputID As Long = -1
    Private wAutomationMode As iAudioChannelDefinitions.AutomationMode_Enum = iAudioChannelDefinitions.AutomationMode_Enum.Read
    Private wEnabled As Boolean = True
    Private wVisible As Boolean = True
    Private wChannelName As String = "Channel X"
    Private wEventsColorRGB As Integer = 1
    Private wTitleColorIndex As Integer = 1
    ''' <summary>
    ''' The default height is 100 scaled for the screen's DPI.
    ''' </summary>
    Private wHeightPixels As Integer = GUIControls.DPI.ScaleY(100)

#End Region

#Region "functions"
    Public Sub ClearChannelSelection() Implements iAudioChannel.ClearChannelSelection
        Project.Util.ClearChannelSelection()
    End Sub

    Public Sub TitleBarDoubleClick() Implements iAudioChannel.TitleBarDoubleClick
        Dim tmp As String = InputBox("New Name", "Change track name", ChannelName)
        ' An empty reply, which is also what cancelling gives, leaves the name unchanged and adds
        ' no undo step.
        If tmp <> "" Then
            ' The undo state is saved before the rename, so undo restores the old name.
            Dim Undo As New UndoClass("change track name", Me.ID, UndoState.UndoStateTypeENUM.ChannelSettings, 0)
            Dim Props As New UndoState.ChannelPropertiesChange
            Props.SaveState(Project, Me.ID)
            Undo.States.Add(Props)
            Project.Undo.AddUndo(Undo)

            ChannelName = tmp
            Project.RaiseEvent_RedrawTrackController(Me, ID)
        End If
    End Sub

    Public Sub TitleBarRightClick() Implements iAudioChannel.TitleBarRightClick
        RaiseEvent TitleBar_RightClick(ID)

    End Sub

#End Region

#Region "Properties"
    Public Property VoiceRemoval As Double Implements iAudioChannel.VoiceRemoval
        Get
            ' No field stores this value; it is read from the engine node, so it needs
            ' AudioEngineChannel to exist.
            Return Me.AudioEngineChannel.VoiceRemoval
        End Get
        Set(ByVal Value As Double)
            ' Util.FixBound is given bounds 0.0 and 1.0 before the value reaches the engine.
            Me.AudioEngineChannel.VoiceRemoval = Util.FixBound(Value, 0.0, 1.0)
        End Set
    End Property
#End Region

#Region "Update Events"
    Public Event Update As iAudioChannel.UpdateEventHandler Implements iAudioChannel.Update
#End Region
#Region "Properties"
    Private wVUMeterAlwaysOutput As Boolean

	Public Event UpdateVUMeterMode(ByVal Sender As Object) Implements iAudioChannel.UpdateVUMeterMode
	Public Event TitleBar_RightClick(ByVal ID As Long)
    Public Property VU_Meter_AlwaysOutputMode() As Boolean Implements iAudioChannel.VU_Meter_AlwaysOutputMode
        Get
            Return wVUMeterAlwaysOutput
        End Get
        Set(ByVal Value As Boolean)
            wVUMeterAlwaysOutput = Value
            ' Listeners are told even when the value is the same, for example when the Record
            ' setter clears the mode.
            RaiseEvent UpdateVUMeterMode(Me)
        End Set
    End Property

    Public Property Visible() As Boolean Implements iAudioChannel.Visible, iChannelCommonProperties.Visible
        Get
            Return wVisible
        End Get
        Set(ByVal value As Boolean)
            wVisible = value
        End Set
    End Property

#End Region

#Region "iChannelCommonProperties"
    Public ReadOnly Property iID() As Long Implements iChannelCommonProperties.iID
        Get
            Return ID
        End Get
    End Property

    Public Shadows Property Title() As String Implements iChannelCommonProperties.Title
        Get
            ' Title is a second name for ChannelName, so setting it also raises UpdateTitleBar.
            Return ChannelName
        End Get
        Set(ByVal value As String)
            ChannelName = value
        End Set
    End Property

#End Region
End Class
