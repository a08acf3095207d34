' Connects the project's audio channels to the audio engine. It builds engine channels and plugs
' each channel's input, either a hardware device or a VST instrument. It routes each channel's
' output to a subgroup, to a main fader, or to a per-device FastConnector, and then turns main
' faders and used connectors into engine output channels. A device or instrument choice is packed
' into one Long: the bits kept by IDMask hold the device, instrument or channel ID, and the flag
' constants mark a stereo pair, a subgroup or a VST instrument. The popup menus and the list
' loader put the same encoded IDs in their item tags, so a picked value can be stored directly as
' a channel's input or output ID. The routing methods throw while the engine runs, and
' RouteOutputsToDevice only creates outputs for connectors that already hold channels, so channels
' must be routed before it is called.
Imports AudioEngine
Imports Main.Util

Public Class Project_Audio

    ''' <summary>
    ''' Keeps only the plain ID bits. Every flag below lies above these bits, so "ID And IDMask"
    ''' strips the flags: for example, 4 + StereoFlag And IDMask gives 4.
    ''' </summary>
    Public Const IDMask As Long = &HFFFFFFFFFFFL

    ''' <summary>
    ''' Marks a stereo pair made of the flagged device and the device whose ID is one higher. The
    ''' three flags are separate bits, so they can be tested with And and combined with the ID by
    ''' addition.
    ''' </summary>
    Public Const StereoFlag As Long = &H100000000000L
    Public Const SubgroupFlag As Long = &H1000000000000L
    Public Const VstInstrumentFlag As Long = &H10000000000000L

    Private Project As ProjectClass
    ''' <summary>
    ''' Tag of the output menu item picked in ShowOutputDevicesMenu. It is set to -1 before the menu
    ''' opens, so it stays -1 when nothing is picked.
    ''' </summary>
    Private ClickedItem As Long
    ''' <summary>
    ''' Tag text of the input menu item picked in ShowInputDevicesMenu. It may take the form
    ''' "ID;offset" when a specific output pair of a multi-output instrument was picked.
    ''' </summary>
    Private ClickedItemSTR As String
    ''' <summary>
    ''' Holds one connector per ASIO output device, created in the constructor. Channels routed
    ''' straight to hardware are mixed here per device.
    ''' </summary>
    Public OutputFastConnectors As New List(Of FastConnector)

    Private EngineSuspended As Boolean

    Private AuxWorkAreaContextMenu As New ContextMenu
    Public AuxWorkAreaContextMenuAnswer As String
    Public Sub ShowAuxWorkAreaContextMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer)
        ' Cleared first so that a dismissed menu leaves Nothing. The click handler fills it with
        ' the chosen aux channel's ID as text.
        AuxWorkAreaContextMenuAnswer = Nothing
        ' "Insert send" offers the project's aux channels, each item tagged with its aux's ID.
        With AuxWorkAreaContextMenu.MenuItems(0)
            ' Rebuilt on every call so the submenu matches the current aux channels. If there are
            ' none, "Insert send" opens an empty submenu.
            .MenuItems.Clear()
            For Each Chn As AudioChannel In Project.AudioChannels
                If Chn.Type = AudioChannel.AudioChannelType.Aux Then
                    Dim Item As New MenuItem(Chn.ChannelName, AddressOf AuxWorkAreaContextMenu_Click)
                    Item.Tag = Chn.ID
                    .MenuItems.Add(Item)
                End If
            Next
        End With
        AuxWorkAreaContextMenu.Show(OwnerCtrl, New Point(X, Y))
    End Sub
    Private Sub AuxWorkAreaContextMenu_Click(ByVal sender As MenuItem, ByVal e As EventArgs)
        AuxWorkAreaContextMenuAnswer = CStr(sender.Tag)
    End Sub

    Public Sub New(ByVal wProject As ProjectClass)
        Me.Project = wProject
        ' Each connector is matched to its device by OutputDeviceID. GetFastConnector and
        ' RouteOutputsToDevice rely on that match.
        For Each dev As DeviceID In AE.ASIOOutputs
            Dim Conn As New FastConnector(AE.SampleRate)
            Conn.OutputDeviceID = dev.ID
            OutputFastConnectors.Add(Conn)
        Next

        ' Index 0 of this menu is the item that ShowAuxWorkAreaContextMenu refills.
        AuxWorkAreaContextMenu.MenuItems.Add("Insert send")

    End Sub

    ''' <summary>
    ''' Linear lookup by the plain device ID. Callers must strip flags first, because a flagged ID
    ''' matches no connector and the result is Nothing.
    ''' </summary>
    Public Function GetFastConnector(ByVal OutputID As Long) As FastConnector
        For Each conn As FastConnector In OutputFastConnectors
            If conn.OutputDeviceID = OutputID Then
                Return conn
            End If
        Next
        Return Nothing
    End Function

    Public Function Create_AE_AudioChannel(ByVal SrcChannel As AudioChannel) As AudioEngine.AudioChannel
        Dim AEChannel As New AudioEngine.AudioChannel(AE.SampleRate)
        ' The engine plays, and the project file saves, the automation that the channel edits.
        AEChannel.AutomationObjs = SrcChannel.Automation

        Select Case SrcChannel.Type
            Case AudioChannel.AudioChannelType.Input
                ' Input channels take the project channel's engine events as a source. The other
                ' channel types get their sources later, through routing or aux connectors.
                AEChannel.PlugChannel(SrcChannel.AudioEngineEvents)
                Project.AudioEngine.InputChannels.Add(AEChannel)
            Case AudioChannel.AudioChannelType.SubGroup
                Project.AudioEngine.SubGroupsChannels.Add(AEChannel)

            Case AudioChannel.AudioChannelType.Aux
                Project.AudioEngine.AuxiliarChannels.Add(AEChannel)
            Case AudioChannel.AudioChannelType.Main
                Project.AudioEngine.MainChannels.Add(AEChannel)
            ' Any channel type outside these four cannot be created in the engine.
            Case Else
                Throw New Exception("Create_AE_AudioChannel - Channel type not supported")
        End Select
        Return AEChannel


    End Function

    Public Sub Create_AE_AudioRoute()

    End Sub

    Public Sub ClearChannelInput(ByVal ChannelID As Long)

        Dim Chn As AudioChannel = Project.AudioChannel(ChannelID)
        Dim i As Integer
        Dim Input As DataFlow_ParentClass

        'Removing inputs is dangerous because we are iterating inside a list
        'while removing elements -> indexing landmines.

        'Therefore, in a Loop, remove 1 item, restart from the beginning,
        'and stop when no VST instruments or device inputs are found.
        With Chn.AudioEngineChannel
' Only VST instrument connectors and device inputs are removed here. Other inputs, such as routed
' channels or the events plugged at creation, stay on the channel. The label is re-entered after
' each removal, and the loop ends when a full pass removes nothing.
Start:
            For i = 0 To .Inputs.Count - 1
                Input = .Inputs(i)
                If TypeOf Input Is VSTInstrumentConnector Then
                    .Inputs.RemoveAt(i)
                    ' The input is detached from the list before Free runs, so the engine no
                    ' longer reaches it while it is being released.
                    Input.Free(True)
                    GoTo Start
                ElseIf TypeOf Input Is DeviceInput Then
                    .Inputs.RemoveAt(i)
                    Input.Free(True)
                    GoTo Start
                End If
            Next i

        End With


    End Sub


    ''' <summary>
    ''' Plugs the channel's input (InputDeviceID) into its engine channel, the counterpart of
    ''' ClearChannelInput: a VST instrument's outputs through a VSTInstrumentConnector, or a device
    ''' (and the next one for a stereo ID) through a DeviceInput. An ID of -1, or one that matches
    ''' nothing, leaves the channel without input.
    ''' </summary>
    Public Sub SetupChannelInput(ByVal ChannelID As Long)
        Dim Chn As AudioChannel = Project.AudioChannel(ChannelID)
        Dim InputID As Long = Chn.InputDeviceID
        ' Only input channels record from a device; the engine starts no other channel's inputs.
        If InputID = -1 OrElse Chn.Type <> AudioChannel.AudioChannelType.Input Then Exit Sub

        If (InputID And VstInstrumentFlag) <> 0 Then
            ' Instruments are stored by their plain ID, so the flag is masked off for the lookup.
            Dim Inst As VstInstruments.VstInstrument = Project.VSTi.GetVSTInstrument(InputID And IDMask)
            If Inst Is Nothing Then Exit Sub
            Dim Conn As New VSTInstrumentConnector
            Conn.VSTInputObj = Inst.VSTFx
            ' Picks which output pair of the instrument feeds this channel. ShowInputDevicesMenu
            ' reports this as an offset of 0, 2, 4 and so on for multi-output instruments.
            Conn.VSTOutputChannel = Chn.InputDeviceVSTChannel
            Chn.AudioEngineChannel.Inputs.Add(Conn)
        Else
            Dim Dev As DeviceID = AE_Util.GetDeviceFromID(InputID And IDMask)
            If Dev Is Nothing Then Exit Sub
            Dim Din As New DeviceInput(AE.SampleRate)
            Din.DeviceIDs(0) = Dev
            If (InputID And StereoFlag) <> 0 Then
                ' The right side of a stereo pair is the device whose ID is one above the left. If
                ' that device is absent, TotalDevices is not set to 2 here.
                Din.DeviceIDs(1) = AE_Util.GetDeviceFromID((InputID And IDMask) + 1)
                If Din.DeviceIDs(1) IsNot Nothing Then Din.TotalDevices = 2
            End If
            ' The host decides through CanEnableInput whether the device may be opened.
            Din.MessageToHost = Project.AudioEngine.MessageToHost
            ' The DeviceInput is only added after it is enabled and can message the host.
            Din.Enabled = True
            Chn.AudioEngineChannel.Inputs.Add(Din)
        End If
    End Sub

    ''' <summary>
    ''' Matches the name without regard to case. Mono device names are tried first, then the joined
    ''' stereo pair names. A stereo match returns the left device's ID plus StereoFlag, and no match
    ''' returns -1.
    ''' </summary>
    Public Function GetInputDeviceID_by_Name(ByVal InputName As String) As Long

        Dim LowercaseInputName As String
        Dim d2 As DeviceID

        If AE.ASIOInputs.Count > 0 Then
            LowercaseInputName = LCase(InputName)
            For Each d As DeviceID In AE.ASIOInputs
                If LowercaseInputName = LCase(d.Name) Then
                    Return d.ID
                End If
            Next

            Dim LowercasePairName As String
            ' Pairs are built from indexes (0,1), (2,3) and so on. With 5 inputs, i takes the
            ' values 0 and 2, so input 4 exists only as a mono name.
            For i As Integer = 0 To AE.ASIOInputs.Count - 2 Step 2
                d2 = AE.ASIOInputs(i)

                LowercasePairName = LCase(JoinInputNames(d2.Name, AE.ASIOInputs(i + 1).Name))
                If LowercasePairName = LowercaseInputName Then
                    Return d2.ID + Project.Audio.StereoFlag
                End If
            Next
        End If

        Return -1

    End Function

    ''' <summary>
    ''' Builds Mono, Stereo and Instruments submenus, each only if it has entries, and checks the
    ''' entry that equals CurID. It returns the picked encoded ID, or -1 when the menu is dismissed
    ''' or has nothing to show. CurOutputChannel is changed only when a specific instrument output
    ''' pair is picked.
    ''' </summary>
    Public Function ShowInputDevicesMenu(ByVal CurID As Long, ByRef CurOutputChannel As Integer, ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Long

        Dim ParentMenu As New ContextMenu
        If AE.ASIOInputs.Count > 0 Then

            Dim d2 As DeviceID
            Dim MonoMenu As New MenuItem("Mono")
            For Each d As DeviceID In AE.ASIOInputs
                Dim Item As New MenuItem(d.Name, AddressOf InputMenu_Click)
                Item.Tag = d.ID
                If d.ID = CurID Then
                    Item.Checked = True
                End If
                MonoMenu.MenuItems.Add(Item)
            Next

            Dim StereoMenu As New MenuItem("Stereo")
            For i As Integer = 0 To AE.ASIOInputs.Count - 2 Step 2
                d2 = AE.ASIOInputs(i)
                Dim ChannelName As String = JoinInputNames(d2.Name, AE.ASIOInputs(i + 1).Name)
                Dim Item As New MenuItem(ChannelName, AddressOf InputMenu_Click)
                ' A stereo entry is encoded as the left device's ID plus StereoFlag, the same form
                ' that GetInputDeviceID_by_Name returns.
                Item.Tag = d2.ID + Project.Audio.StereoFlag
                If d2.ID + Project.Audio.StereoFlag = CurID Then
                    Item.Checked = True
                End If
                StereoMenu.MenuItems.Add(Item)
            Next

            ParentMenu.MenuItems.Add(MonoMenu)
            ParentMenu.MenuItems.Add(StereoMenu)
        End If

        'Show Vst Instruments
        If Project.VSTi.VSTInstrumentList.Count > 0 Then
            Dim InstrumentMenu As New MenuItem("Instruments")
            Dim DefaultPresent, MenuChecked As Boolean
            For x_InstrumentIndex As Integer = 0 To Project.VSTi.VSTInstrumentList.Count - 1
                DefaultPresent = False
                With Project.VSTi.VSTInstrumentList(x_InstrumentIndex)
                    'Parent menu for this VST Instrument
                    Dim VstProgramMenu As New MenuItem(.DisplayName, AddressOf InputMenu_Click)
                    VstProgramMenu.Tag = .ID + VstInstrumentFlag
                    InstrumentMenu.MenuItems.Add(VstProgramMenu)


                    'Make sub-menu for listing outputs, but only if needed for multi-out vst instruments
                    If .Outputs > 2 Then
                        Dim DefaultLabel As String
                        Dim OutputChannels As MenuItem
                        ' The loop steps over output pairs. For 6 outputs, x_Output takes 1, 3 and
                        ' 5, giving "Output 1-2 (Default)", "Output 3-4" and "Output 5-6" with
                        ' offsets 0, 2 and 4.
                        For x_Output As Integer = 1 To .Outputs Step 2
                            DefaultLabel = ""
                            If x_Output = 1 Then
                                DefaultLabel = " (Default)"
                            End If

                            OutputChannels = New MenuItem("Output " & x_Output & "-" & x_Output + 1 & DefaultLabel, AddressOf InputMenu_Click)
                            ' This tag carries both the instrument ID and the output offset,
                            ' joined by ";". The result code after the menu splits it back apart.
                            OutputChannels.Tag = CStr(.ID + VstInstrumentFlag) & ";" & CStr(x_Output - 1)
                            If .ID + VstInstrumentFlag = CurID AndAlso CurOutputChannel = x_Output - 1 Then
                                OutputChannels.Checked = True
                                DefaultPresent = True
                            End If
                            VstProgramMenu.MenuItems.Add(OutputChannels)
                        Next
                    End If


                    ' The parent entry is checked only when none of its output pair entries
                    ' already shows the current selection.
                    If DefaultPresent = False AndAlso .ID + VstInstrumentFlag = CurID Then
                        VstProgramMenu.Checked = True
                    End If
                End With
            Next

            'only add menu if at least one vst instrument is loaded
            ParentMenu.MenuItems.Add(InstrumentMenu)
        End If


        'show ASIO input
        If ParentMenu.MenuItems.Count > 0 Then
            ' Reset before the menu opens, so an empty string afterwards means nothing was picked.
            ClickedItemSTR = ""
            ParentMenu.Show(OwnerCtrl, New Point(X, Y))
            ' Pumps pending messages so that InputMenu_Click runs and fills ClickedItemSTR before
            ' it is read below.
            Application.DoEvents()
            ParentMenu.Dispose()

            If ClickedItemSTR <> "" Then
                If ClickedItemSTR.Contains(";") = True Then
                    Dim Fields() As String = Split(ClickedItemSTR, ";")
                    ' Only an output pair pick reaches this line. It updates the caller's output
                    ' offset through ByRef, and the instrument ID in the first field is returned.
                    CurOutputChannel = CInt(Fields(1))
                    Return CLng(Fields(0))
                Else
                    Return CLng(ClickedItemSTR)
                End If
            Else
                Return -1
                'no item selected
            End If
        Else
            Return -1
            'no input available
        End If

    End Function

    ''' <summary>
    ''' Appends one item for each mono input and then one for each stereo pair to the list, without
    ''' clearing it first. Each item carries its encoded ID as text in Tag. It returns False and
    ''' adds nothing when there are no inputs.
    ''' </summary>
    Public Function LoadInputList(ByRef wList As ListBox, ByVal SelectedInputTitle As String) As Boolean

        Dim ComboItem As StringWithTag
        If AE.ASIOInputs.Count > 0 Then
            For Each Dev As DeviceID In AE.ASIOInputs
                ComboItem = New StringWithTag()
                ComboItem.Tag = CStr(Dev.ID)
                ComboItem.Text = Dev.Name
                wList.Items.Add(ComboItem)
                ' The title is compared without regard to case. If several items match, the last
                ' one added stays selected.
                If StrComp(ComboItem.Text, SelectedInputTitle, vbTextCompare) = 0 Then
                    wList.SelectedItem = ComboItem
                End If
            Next

            Dim Dev2 As DeviceID
            For i As Integer = 0 To AE.ASIOInputs.Count - 2 Step 2
                Dev2 = AE.ASIOInputs(i)

                ComboItem = New StringWithTag(JoinInputNames(Dev2.Name, AE.ASIOInputs(i + 1).Name))
                ComboItem.Tag = CStr(Dev2.ID + StereoFlag)
                wList.Items.Add(ComboItem)
                If StrComp(ComboItem.Text, SelectedInputTitle, vbTextCompare) = 0 Then
                    wList.SelectedItem = ComboItem
                End If
            Next

            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Shows Mono, Stereo and SubGroups submenus of output targets and returns the picked encoded
    ''' ID, or -1 when nothing is picked or no outputs exist. MainFaderMode leaves out Mono and
    ''' SubGroups, so a main fader can only take a stereo pair. HideSubs leaves out SubGroups as
    ''' well.
    ''' </summary>
    Public Function ShowOutputDevicesMenu(ByVal CurID As Long, ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer, ByVal MainFaderMode As Boolean, ByVal HideSubs As Boolean) As Long
        Dim Menu As ContextMenu
        Dim Item As MenuItem
        Dim Item_SubGroups As MenuItem
        Dim SubItem As MenuItem

        If AE.ASIOOutputs.Count > 0 Then
            Menu = New ContextMenu()

            Dim MonoMenu As New MenuItem("Mono")
            For Each d As DeviceID In AE.ASIOOutputs
                Item = New MenuItem(d.Name, AddressOf OutputMenu_Click)
                Item.Tag = d.ID
                If d.ID = CurID Then
                    Item.Checked = True
                End If
                MonoMenu.MenuItems.Add(Item)
            Next

            Dim d2 As DeviceID
            Dim Stereomenu As New MenuItem("Stereo")
            For i As Integer = 0 To AE.ASIOOutputs.Count - 2 Step 2
                d2 = AE.ASIOOutputs(i)
                Dim ChannelName As String = pvJoinOutputNames(d2.Name, AE.ASIOOutputs(i + 1).Name)
                Item = New MenuItem(ChannelName, AddressOf OutputMenu_Click)
                Item.Tag = d2.ID + StereoFlag
                If d2.ID + StereoFlag = CurID Then
                    Item.Checked = True
                End If
                Stereomenu.MenuItems.Add(Item)
            Next

            Item_SubGroups = New MenuItem("SubGroups")
            For i As Integer = 0 To Project.AudioChannels.Count - 1
                With Project.AudioChannels(i)
                    If .Type = AudioChannel.AudioChannelType.SubGroup Then
                        SubItem = New MenuItem(.ChannelName, AddressOf OutputMenu_Click)
                        ' A subgroup target is encoded as the subgroup channel's ID plus
                        ' SubgroupFlag. RouteChannelToOutput tests this flag to plug into that
                        ' channel.
                        SubItem.Tag = .ID + SubgroupFlag
                        If .ID + SubgroupFlag = CurID Then
                            SubItem.Checked = True
                        End If
                        Item_SubGroups.MenuItems.Add(SubItem)
                    End If
                End With
            Next

            '********************* Add Monos

            If MainFaderMode = False Then
                Menu.MenuItems.Add(MonoMenu)
            End If

            '******************************* Add Stereo inputs
            Menu.MenuItems.Add(Stereomenu)

            If HideSubs = False Then
                ' The SubGroups menu is added only when at least one subgroup channel exists.
                If Item_SubGroups.MenuItems.Count > 0 And MainFaderMode = False Then
                    Menu.MenuItems.Add(Item_SubGroups)
                End If
            End If

            ClickedItem = -1
            Menu.Show(OwnerCtrl, New Point(X, Y))
            ' Pumps pending messages so that OutputMenu_Click can set ClickedItem before it is
            ' returned.
            Application.DoEvents()
            Menu.Dispose()

            Return ClickedItem
        Else
            Return -1
        End If

    End Function

    Public Function GetInputName(ByVal InputID As Long) As String

        If (InputID And VstInstrumentFlag) > 0 Then
            For Each vsti As VstInstruments.VstInstrument In Project.VSTi.VSTInstrumentList
                If vsti.ID = (InputID And IDMask) Then
                    Return vsti.DisplayName
                End If
            Next
        Else
            Dim i As Integer = 0
            ' Flags are masked off, so the mono and stereo forms of a device find the same index.
            ' If no device matches, i ends equal to Count.
            Dim grp As Long = InputID And IDMask
            For Each d As DeviceID In AE.ASIOInputs
                If d.ID = grp Then
                    Exit For
                End If
                i += 1
            Next

            ' A stereo name needs a device after index i. With 4 inputs, a stereo ID on index 3
            ' falls through to the mono name of that device.
            If i < AE.ASIOInputs.Count - 1 And (InputID And StereoFlag) > 0 Then
                Return JoinInputNames(AE.ASIOInputs(i).Name, AE.ASIOInputs(i + 1).Name)
            ElseIf i < AE.ASIOInputs.Count Then
                Return AE.ASIOInputs(i).Name
            End If
        End If

        ' Reached for an instrument ID with no loaded instrument, or an input ID that matches no
        ' present device.
        Return "Error"
    End Function

    ''' <summary>
    ''' Builds a display name for an input pair. "Input l" with "Input r" gives "Input L-R". Names
    ''' holding "left" and "right" give the shared text when both turn into the same string after
    ''' replacing those words with "STEREO", so "Mic left" and "Mic right" give "Mic STEREO".
    ''' Otherwise the names are joined after their common prefix.
    ''' </summary>
    Public Shared Function JoinInputNames(ByVal Input1 As String, ByVal Input2 As String) As String

        If StrComp(Input1, "Input l", vbTextCompare) = 0 AndAlso StrComp(Input2, "Input r", vbTextCompare) = 0 Then
            Return "Input L-R"
        End If

        If InStr(Input1, "left", vbTextCompare) > 0 AndAlso InStr(Input2, "right", vbTextCompare) > 0 Then
            Dim i1 As String = Replace(Input1, "left", "STEREO", , , vbTextCompare)
            Dim i2 As String = Replace(Input2, "right", "STEREO", , , vbTextCompare)
            If i1 = i2 Then
                Return i1
            End If
        End If

        Dim i, minlen As Integer
        minlen = CInt(IIf(Len(Input1) < Len(Input2), Len(Input1), Len(Input2)))
        ' The loop finds the first position where the names differ, ignoring case. If they match
        ' over the whole shorter length, i ends at minlen + 1.
        For i = 1 To minlen
            If LCase(Mid(Input1, i, 1)) <> LCase(Mid(Input2, i, 1)) Then
                Exit For
            End If
        Next

        If i > 1 Then
            Dim Suffix As String
            ' Worked case: "Analog 1" and "Analog 2" first differ at position 8, so the suffix is
            ' "2" and the result is "Analog 1-2". When the first characters already differ, i
            ' stays 1 and only Input1 is returned.
            Suffix = Mid(Input2, i, Len(Input2) - i + 1)
            Return Input1 & "-" & Suffix
        Else
            Return Input1
        End If

    End Function


    Public Function GetOutputName(ByVal OutputID As Long) As String

        If (OutputID And VstInstrumentFlag) > 0 Then
            'vst instruments not supported yet
            Throw New Exception("VST Names not supported")
        Else
            Dim i As Integer = 0
            Dim grp As Long = OutputID And IDMask
            For Each d As DeviceID In AE.ASIOOutputs
                If d.ID = grp Then
                    Exit For
                End If
                i += 1
            Next

            ' Mirrors the input lookup. A stereo ID whose left device is the last output falls
            ' back to that device's own name.
            If i < AE.ASIOOutputs.Count - 1 And (OutputID And StereoFlag) > 0 Then
                Return pvJoinOutputNames(AE.ASIOOutputs(i).Name, AE.ASIOOutputs(i + 1).Name)
            Else
                Return AE.ASIOOutputs(i).Name
            End If
        End If

    End Function

    ''' <summary>
    ''' Only the exact "output l" and "output r" pair, in any case, gets a joined name. Any other
    ''' pair is shown under its left device's name.
    ''' </summary>
    Private Function pvJoinOutputNames(ByVal Output1 As String, ByVal Output2 As String) As String

        If StrComp(Output1, "output l", vbTextCompare) = 0 AndAlso StrComp(Output2, "output r", vbTextCompare) = 0 Then
            Return "Output L-R"
        End If

        Return Output1

    End Function
    Private Sub OutputMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        ClickedItem = CLng(CType(sender, MenuItem).Tag)
    End Sub

    Private Sub InputMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        ClickedItemSTR = CStr(CType(sender, MenuItem).Tag)
    End Sub

    ''' <summary>
    ''' Returns the name unchanged.
    ''' </summary>
    Public Shared Function FormatDeviceName(ByVal Name As String) As String

        Return Name
    End Function

    ''' <summary>
    ''' Returns False when a main channel already uses exactly this output ID. The comparison
    ''' includes the flags, so 4 and 4 + StereoFlag count as different outputs.
    ''' </summary>
    Public Function ValidMainFaderOutput(ByVal OutputID As Long) As Boolean

        For Each Chn As AudioChannel In Project.AudioChannels
            If Chn.Type = AudioChannel.AudioChannelType.Main Then
                If Chn.OutputDeviceID = OutputID Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Compares the ID as given, with no masking, against the present output devices.
    ''' </summary>
    Public Shared Function HardwareOutputIsValid(ByVal DeviceID As Long) As Boolean
        For Each devid As DeviceID In AE.ASIOOutputs
            If devid.ID = DeviceID Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Compares the ID as given, with no masking, against the present input devices.
    ''' </summary>
    Public Shared Function HardwareInputIsValid(ByVal DeviceID As Long) As Boolean
        For Each devid As DeviceID In AE.ASIOInputs
            If devid.ID = DeviceID Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Finds the main fader whose stereo pair covers the given output. If the masked device sits at
    ''' an odd index, it is the right half of a pair, so the ID is rewritten to the left neighbour's
    ''' ID plus StereoFlag. For example, the device at index 3 becomes the device at index 2 plus
    ''' StereoFlag.
    ''' </summary>
    Public Function GetMainFaderForOutput(ByVal OutputID As Long) As AudioChannel

        Dim GroupID As Long = OutputID And Project.Audio.IDMask
        For i As Integer = 0 To AE.ASIOOutputs.Count - 1
            Dim Dev As DeviceID = AE.ASIOOutputs(i)
            If Dev.ID = GroupID And (i Mod 2) = 1 Then
                OutputID = AE.ASIOOutputs(i - 1).ID + Project.Audio.StereoFlag
                Exit For
            End If
        Next

        For Each chn As AudioChannel In Project.AudioChannels
            If chn.Type = AudioChannel.AudioChannelType.Main Then
                ' An ID from an even index keeps whatever flags the caller passed.
                ' RouteChannelToOutput adds StereoFlag so that a mono left device also matches the
                ' fader on its pair.
                If chn.OutputDeviceID = OutputID Then
                    Return chn
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Plugs a non-main channel into exactly one destination, after removing its previous routing.
    ''' A subgroup ID goes to that subgroup. A device covered by a main fader goes into the fader.
    ''' Otherwise the channel goes to the per-device FastConnectors. Errors are thrown, and the
    ''' shown path always returns True.
    ''' </summary>
    Public Function RouteChannelToOutput(ByVal Chn As AudioChannel) As Boolean

        If Project.AudioEngine.IsRunning Then
            Throw New Exception("RouteChannelToOutput called with engine running")
        End If

        If Chn.Type = AudioChannel.AudioChannelType.Main Then
            Throw New Exception("RouteChannelToOutput - Main faders not supported")
        End If
        Dim MainFader As AudioChannel
        With Project.AudioEngine

            ' Clearing the old routing first stops a channel from being mixed into two
            ' destinations after a change.
            RemoveChannelFromOutput(Chn) ''remove current routing

            'Execute Output Connector
            If (Chn.OutputDeviceID And SubgroupFlag) > 0 Then
                Project.AudioChannel(Chn.OutputDeviceID And Project.Audio.IDMask).AudioEngineChannel.PlugChannel(Chn.AudioEngineChannel)
            Else
                ' StereoFlag is added so that a mono target on either device of a main fader's
                ' pair finds that fader.
                MainFader = GetMainFaderForOutput(Chn.OutputDeviceID Or StereoFlag)
                If Not MainFader Is Nothing Then
                    MainFader.AudioEngineChannel.PlugChannel(Chn.AudioEngineChannel)
                Else
                    If (Chn.OutputDeviceID And StereoFlag) > 0 Then
                        ' A stereo connector must start on an even ASIO channel. Left and right
                        ' then land on a proper hardware pair, such as 0 and 1, not 1 and 2.
                        If AE_Util.GetDeviceFromID(Chn.OutputDeviceID And Project.Audio.IDMask).ASIO_ChannelNumber Mod 2 = 1 Then Throw New Exception("RouteChannelToOutput" & vbCrLf & "Uneven channel number being assigned to stereo connector")
                        ' For a stereo target on device 6 with no main fader, connector 6 takes
                        ' the channel's side 0 and connector 7 takes side 1.
                        GetFastConnector(Chn.OutputDeviceID And IDMask).PlugChannel(Chn.AudioEngineChannel, 0)
                        GetFastConnector((Chn.OutputDeviceID And IDMask) + 1).PlugChannel(Chn.AudioEngineChannel, 1)
                    Else
                        GetFastConnector(Chn.OutputDeviceID And IDMask).PlugChannel(Chn.AudioEngineChannel, 0)
                    End If
                End If
            End If
        End With

        Return True

    End Function

    ''' <summary>
    ''' Looks first in subgroup and main channels and stops at the first match, so in that case the
    ''' FastConnectors are not checked. Otherwise it asks every connector to drop the channel, so
    ''' both sides of a stereo routing go. It returns True if anything was removed.
    ''' </summary>
    Public Function RemoveChannelFromOutput(ByVal srcChn As AudioChannel) As Boolean

        Dim i As Integer
        Dim Fader As AudioChannel
        Dim Input As DataFlow_ParentClass

        For Each Fader In Project.AudioChannels
            If (Fader.Type = AudioChannel.AudioChannelType.SubGroup OrElse Fader.Type = AudioChannel.AudioChannelType.Main) Then

                With Fader.AudioEngineChannel
                    For i = 0 To .Inputs.Count - 1
                        Input = .Inputs(i)
                        If Input Is srcChn.AudioEngineChannel Then
                            .Inputs.RemoveAt(i)
                            ' Returning right after RemoveAt means the loop never continues on the
                            ' shortened list.
                            Return True
                        End If
                    Next i
                End With
            End If

        Next

        Dim b As Boolean = False
        For Each conn As FastConnector In OutputFastConnectors
            With conn
                If .RemoveChannel(srcChn.AudioEngineChannel) = True Then
                    b = True
                End If
            End With
        Next
        Return b

    End Function

    ''' <summary>
    ''' Called with a main fader that covers a device pair. It moves every non-main channel aimed at
    ''' either device of that pair, mono or stereo, into the fader. Channels routed to subgroups are
    ''' skipped, because their low bits hold a channel ID, not a device ID.
    ''' </summary>
    Public Function RouteChannelsToMainFader(ByVal mainChn As AudioChannel) As Boolean

        ' The fader's pair is its masked device ID and the next one. For a fader on device 4,
        ' channels on 4 or 5 are moved.
        Dim LeftCh As Long = (mainChn.OutputDeviceID And IDMask)
        Dim RightCh As Long = (mainChn.OutputDeviceID And IDMask) + 1
        For Each Chn As AudioChannel In Project.AudioChannels
            If Chn.Type <> AudioChannel.AudioChannelType.Main Then 'Prevent route to itself
                If (Chn.OutputDeviceID And SubgroupFlag) = 0 AndAlso ((Chn.OutputDeviceID And IDMask) = LeftCh Or (Chn.OutputDeviceID And IDMask) = RightCh) Then

                    RemoveChannelFromOutput(Chn)
                    mainChn.AudioEngineChannel.PlugChannel(Chn.AudioEngineChannel)

                End If
            End If

        Next

        Return True
    End Function

    ''' <summary>
    ''' Re-runs RouteChannelToOutput for every non-main channel on either device of the pair. Each
    ''' channel then goes to a main fader if one now covers the pair, or otherwise back to the
    ''' FastConnectors. Because of that call, the engine must be stopped.
    ''' </summary>
    Public Function ReRouteChannels(ByVal OutputDeviceID As Long) As Boolean
        Dim LeftCh As Long = (OutputDeviceID And IDMask)
        Dim RightCh As Long = (OutputDeviceID And IDMask) + 1
        For Each Chn As AudioChannel In Project.AudioChannels
            If Chn.Type <> AudioChannel.AudioChannelType.Main Then 'Prevent route to itself
                If (Chn.OutputDeviceID And IDMask) = LeftCh Or (Chn.OutputDeviceID And IDMask) = RightCh Then

                    If RouteChannelToOutput(Chn) = False Then
                        Throw New Exception("ReRouteChannels - Could not reroute channel: " & OutputDeviceID)
                    End If

                End If
            End If

        Next

        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the engine's output list from scratch. It makes one stereo output per main channel
    ''' and one mono output per FastConnector that has channels and whose device is not already
    ''' driven by a main channel.
    ''' </summary>
    Public Function RouteOutputsToDevice() As Boolean

        If Project.AudioEngine.IsRunning Then
            Throw New Exception("RouteOutputsToDevice called with engine running")
        End If
        With Project.AudioEngine
            .OutputChannels.Clear()


            'Add Main Channels outputs
            Dim Used(AudioEngine.AE.ASIOOutputs.Count + AudioEngine.AE.ASIOInputs.Count + 10) As Boolean
            Dim OutputChn As OutputChannel
            Dim DevLeft As Integer
            Dim DevRight As Integer
            For Each Chn As AudioChannel In Project.AudioChannels
                If Chn.Type = AudioChannel.AudioChannelType.Main Then

                    DevLeft = CInt(Chn.OutputDeviceID And IDMask)
                    DevRight = DevLeft + 1
                    ' Used is indexed by device ID. Marking both devices of a main fader's pair
                    ' keeps a connector on the same device from adding a second output there.
                    Used(DevLeft) = True
                    Used(DevRight) = True

                    OutputChn = New OutputChannel(AE.SampleRate)
                    OutputChn.DeviceIDs(0) = AE_Util.GetDeviceFromID(DevLeft)
                    OutputChn.DeviceIDs(1) = AE_Util.GetDeviceFromID(DevRight)
                    OutputChn.TotalChannels = 2
                    OutputChn.InputObj = Chn.AudioEngineChannel
                    .Util_AddOutputChannel(OutputChn)

                End If
            Next

            'Add rest of outputs
            For Each Conn As FastConnector In OutputFastConnectors
                ' Connectors that no channel was routed to get no output channel.
                If Conn.InputChannels.Count > 0 Then
                    If Used(CInt(Conn.OutputDeviceID)) = False Then
                        OutputChn = New OutputChannel(AE.SampleRate)
                        OutputChn.DeviceIDs(0) = AE_Util.GetDeviceFromID(Conn.OutputDeviceID)
                        OutputChn.TotalChannels = 1
                        OutputChn.InputObj = Conn
                        .Util_AddOutputChannel(OutputChn)
                    End If
                End If
            Next


        End With
        Return True
    End Function

    ''' <summary>
    ''' Removes the first InternalConnector in the aux channel's inputs that reads from the source
    ''' channel's engine channel. The aux channel is locked for the change so that the engine does
    ''' not see the list while it is being edited.
    ''' </summary>
    Public Sub RemoveAuxiliarConnector(ByVal AuxChannel As AudioChannel, ByVal SrcChannel As AudioChannel)
        Dim Input As DataFlow_ParentClass
        Dim IntConnector As InternalConnector

        For Each Input In AuxChannel.AudioEngineChannel.Inputs
            If TypeOf Input Is InternalConnector Then
                IntConnector = CType(Input, InternalConnector)
                If IntConnector.InputObj Is SrcChannel.AudioEngineChannel Then
                    AuxChannel.AudioEngineChannel.LockChannel()
                    AuxChannel.AudioEngineChannel.Inputs.Remove(Input)
                    AuxChannel.AudioEngineChannel.UnlockChannel()
                    ' Leaving right after the removal means the enumeration never resumes on the
                    ' changed list.
                    Exit Sub
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the send connector that feeds SrcChannel into the aux channel. If none exists and
    ''' CreateConnector is True, it creates and adds one, and if it is False it throws.
    ''' </summary>
    Public Function GetAuxiliarConnector(ByVal SrcChannel As AudioChannel, ByVal AuxID As Long, ByVal CreateConnector As Boolean) As InternalConnector
        Dim AuxChannel As AudioChannel
        Dim Input As DataFlow_ParentClass
        Dim IntConnector As InternalConnector

        AuxChannel = Project.AudioChannel(AuxID)
        For Each Input In AuxChannel.AudioEngineChannel.Inputs
            If TypeOf Input Is InternalConnector Then
                IntConnector = CType(Input, InternalConnector)
                If IntConnector.InputObj Is SrcChannel.AudioEngineChannel Then
                    Return CType(Input, InternalConnector)
                End If
            End If
        Next


        If CreateConnector = False Then 'This checks if function not being called by schedule update

            Throw New Exception("ProjectAudio::GetAuxiliarConnector - Connector not found")

        End If
        ' The connector reads from the source channel's engine channel, which is the object the
        ' search above compares against.
        Dim Con As New AudioEngine.InternalConnector(AE.SampleRate, SrcChannel.AudioEngineChannel)
        ' While the engine runs, the connector is added under the channel lock and initialised
        ' with the current buffer size and sample rate before the channel is unlocked. While the
        ' engine is stopped, it is only added.
        If Project.AudioEngine.IsRunning Then
            AuxChannel.AudioEngineChannel.LockChannel()
            AuxChannel.AudioEngineChannel.Inputs.Add(Con)
            Con.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)
            AuxChannel.AudioEngineChannel.UnlockChannel()
        Else
            AuxChannel.AudioEngineChannel.Inputs.Add(Con)
        End If


        Return Con

    End Function


    ''' <summary>
    ''' Steps by two from index 0, so it checks the left device of each output pair as a stereo ID.
    ''' It returns True as soon as one pair is not used by a main channel.
    ''' </summary>
    Public Function CanAddNewMainChannel() As Boolean

        'at least one available output
        For x As Integer = 0 To AE.ASIOOutputs.Count - 1 Step 2
            Dim Dev As DeviceID = AE.ASIOOutputs(x)
            If Project.Audio.ValidMainFaderOutput(Dev.ID + Project.Audio.StereoFlag) Then
                Return True
            End If
        Next
        Return False

    End Function

    Public Sub SetAllChannelsInputToDefaultDevice()
        Dim DefaultDevice As Long

        ' The default input name resolves to a mono or stereo encoded ID, or to -1 when no device
        ' matches.
        DefaultDevice = Project.Audio.GetInputDeviceID_by_Name(GlobalSettings.Engine.DefaultInput)
        Dim CurChn As Object
        For Each CurChn In Project.Channels
            If TypeOf CurChn Is AudioChannel Then
                With CType(CurChn, AudioChannel)
                    ' Non-music audio channels get the default device. Music channels get -1,
                    ' which SetupChannelInput treats as having no input. MIDI channels are only
                    ' deselected.
                    If .IsMusicChannel = False Then
                        .InputDeviceID = DefaultDevice
                    Else
                        .InputDeviceID = -1
                    End If
                End With
            ElseIf TypeOf CurChn Is MidiChannel Then
                CType(CurChn, MidiChannel).Selected = False
            End If
        Next CurChn
    End Sub
End Class
