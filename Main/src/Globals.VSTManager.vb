' Keeps the shared list of plug-in entries, including built-in effects registered under a "gf\"
' path. It builds menus nested by each entry's RelativeFolderPath and creates effect objects from
' a path. Paths starting with "gf\" or "gf:" go to DrateRix.FxList, and any other path gets a
' blank VSTFx that the caller loads. Menu clicks store the item's Tag in mnuClickedItem, which
' ShowVSTFxMenu returns once the menu has closed.
Imports AudioEngine, Microsoft.win32

Partial Public Class VSTManager
    ''' <summary>
    ''' FileSize given to built-in entries in LoadDrateRix.
    ''' </summary>
    Private Const GFEffectFileSize As Integer = -1

    Partial Public Class VstInfo
        Implements IComparable(Of VstInfo)

        Public Path As String
        Public FileSize As Integer
        Public Valid As Boolean
        Public RelativeFolderPath As String
        Public SettingsPath As String
        Public Enabled As Boolean
        Public CustomName As String
        Public NonCompatible As Boolean

        ''' <summary>
        ''' CustomName wins when set. Otherwise the plug-in's own effect name is used.
        ''' </summary>
        Public ReadOnly Property DisplayName() As String
            Get
                If CustomName <> "" Then Return CustomName

                Return VstINFO.effectName
            End Get
        End Property

        ''' <summary>
        ''' Orders entries by folder, then display name, by comparing "folder\name" strings, for
        ''' example "Dyn\Comp" against "Dyn\Gate". VSTList.Sort uses this order, so the menu
        ''' builders add entries in sorted order.
        ''' </summary>
        Public Function CompareTo(ByVal other As VstInfo) As Integer Implements System.IComparable(Of VstInfo).CompareTo
            Dim s As String = RelativeFolderPath & "\" & DisplayName
            Dim f As String = other.RelativeFolderPath & "\" & other.DisplayName

            Return s.CompareTo(f)
        End Function
    End Class

    Public Shared VSTList As New List(Of VstInfo)

    Public Shared VstFXContextMenu As New ContextMenu
    Public Shared VstInstrumentsContextMenu As New ContextMenu
    Private Shared mnuClickedItem As String
    Private Shared mnuCopy As MenuItem

    ''' <summary>
    ''' Rebuilds the copy submenu from the other audio channels and shows the effects menu. Each
    ''' channel with effects gets a submenu with "Copy all" tagged ":copyall:&lt;id&gt;", followed
    ''' by one item per effect tagged ":copy:&lt;id&gt;-&lt;ObjectID&gt;". For example, effect
    ''' object 7 on channel 3 gives ":copy:3-7". It returns the clicked tag, or "" when nothing was
    ''' chosen.
    ''' </summary>
    Public Shared Function ShowVSTFxMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer, ByVal Project As ProjectClass, ByVal ChannelID As Long) As String
        mnuClickedItem = ""

        Dim Found As Boolean
        If Project Is Nothing Then
            mnuCopy.Enabled = False
        Else
            mnuCopy.MenuItems.Clear()
            With Project
                For Each id As Long In .ChannelsOrder
                    ' The channel the menu is opened for is left out of the copy sources.
                    If id = ChannelID Then Continue For
                    Dim obj As Object = .Channel(id)
                    If TypeOf obj Is AudioChannel Then
                        Dim achn As AudioChannel = obj
                        Dim LastMI As MenuItem = Nothing
                        For Each vst As VSTFx In achn.AudioEngineChannel.FXList

                            Found = True
                            ' A channel's submenu is created on its first effect, so channels
                            ' without effects get no entry.
                            If LastMI Is Nothing Then
                                LastMI = mnuCopy.MenuItems.Add(achn.ChannelName)
                                With LastMI.MenuItems.Add("Copy all", AddressOf VSTMenu_Click)
                                    .Tag = ":copyall:" & id
                                End With

                                LastMI.MenuItems.Add("-")
                            End If

                            With LastMI.MenuItems.Add(vst.DisplayName, AddressOf VSTMenu_Click)
                                .Tag = ":copy:" & id & "-" & vst.ObjectID
                            End With
                        Next
                    End If
                Next
            End With

            mnuCopy.Enabled = Found
        End If

        VstFXContextMenu.Show(OwnerCtrl, New Point(X, Y))
        ' DoEvents runs pending messages so that VSTMenu_Click has stored the tag before
        ' mnuClickedItem is returned.
        Application.DoEvents()

        Return mnuClickedItem
    End Function

    ''' <summary>
    ''' The prefix test ignores case. Replace with count -1 strips every occurrence of the prefix,
    ''' so "gf\Chorus" requests "Chorus" from DrateRix.FxList. For other paths the returned VSTFx
    ''' still needs LoadVST.
    ''' </summary>
    Public Shared Function GetVSTObj(ByVal dllVstPath As String, ByVal SampleRate As Integer, ByVal MidiClock As AudioEngine.MidiClock) As AudioEngine.VSTFx
        If StrComp(Left(dllVstPath, 3), "gf\", CompareMethod.Text) = 0 Then
            Return DrateRix.FxList.GetNewFxObj(Replace(dllVstPath, "gf\", "", 1, -1, CompareMethod.Text), SampleRate, MidiClock)
        ElseIf StrComp(Left(dllVstPath, 3), "gf:", CompareMethod.Text) = 0 Then
            Return DrateRix.FxList.GetNewFxObj(Replace(dllVstPath, "gf:", "", 1, -1, CompareMethod.Text), SampleRate, MidiClock)
        Else
            Return New VSTFx(SampleRate, MidiClock)
        End If
    End Function

    ''' <summary>
    ''' Adds one enabled, valid entry per built-in effect, with path "gf\" plus its name and its
    ''' product name as the settings folder. Each object is made only to read its Info, so a
    ''' throwaway MidiClock is enough.
    ''' </summary>
    Private Shared Sub LoadDrateRix()
        Dim t As New MidiClock(New Object)
        For Each vstname As String In DrateRix.FxList.EffectNames
            Dim g As VSTFx = DrateRix.FxList.GetNewFxObj(vstname, AE.SampleRate, t)

            Dim vi As New VstInfo
            With vi
                .Enabled = True
                .FileSize = GFEffectFileSize
                .NonCompatible = False
                .Path = "gf\" & vstname
                .Valid = True

                .VstINFO = g.Info
                .RelativeFolderPath = "BRIRETO Software"
                .SettingsPath = g.Info.productName
            End With
            VSTList.Add(vi)
        Next
    End Sub

    ''' <summary>
    ''' FxVSTs True lists only non-instruments, and False lists only instruments. Only enabled,
    ''' valid, compatible entries appear. Each folder segment becomes a submenu. For example,
    ''' "Dyn\Comp" puts the item under "Dyn", then "Comp", and existing folder submenus are reused.
    ''' Leaf items carry the entry's Path as their Tag.
    ''' </summary>
    Private Shared Sub CreateVSTMenu(ByVal FxVSTs As Boolean, ByVal outMenu As Menu)
        Dim OutMenu2 As Menu = outMenu

        VSTList.Sort()

        For Each it As VstInfo In VSTList
            ' Each entry starts again at the root menu.
            OutMenu = OutMenu2
            If it.Enabled And Not it.NonCompatible And it.Valid Then
                If it.VstINFO.isInstrument = FxVSTs Then Continue For
                Dim f() As String = Split(it.RelativeFolderPath, "\")

                For r = 0 To f.GetUpperBound(0)
                    ' Empty segments add no level, so an empty RelativeFolderPath puts the item at
                    ' the root.
                    If f(r) <> "" Then
                        For Each tmi As MenuItem In OutMenu.MenuItems
                            ' The "/f/" tag marks folder submenus, so a plug-in item with the same
                            ' text is not mistaken for a folder.
                            If tmi.Text = f(r) AndAlso tmi.Tag = "/f/" Then
                                OutMenu = tmi
                                GoTo jmp
                            End If
                        Next

                        OutMenu = OutMenu.MenuItems.Add(f(r))
                        OutMenu.Tag = "/f/"
jmp:
                    End If
                Next

                Dim mi As MenuItem = OutMenu.MenuItems.Add(it.DisplayName, AddressOf VSTMenu_Click)
                mi.Tag = it.Path
            End If
        Next
    End Sub

    ''' <summary>
    ''' ToolStrip version of CreateVSTMenu. It uses the caller's click handler and does not filter
    ''' on Enabled, NonCompatible or Valid.
    ''' </summary>
    Private Shared Sub CreateVSTMenu2(ByVal FxVSTs As Boolean, ByVal outMenu As ToolStripDropDownItem, ByVal onClick As EventHandler)
        Dim OutMenu2 As ToolStripDropDownItem = outMenu

        VSTList.Sort()

        For Each it As VstInfo In VSTList
            OutMenu = OutMenu2
            If it.VstINFO.isInstrument = FxVSTs Then Continue For
            Dim f() As String = Split(it.RelativeFolderPath, "\")

            For r = 0 To f.GetUpperBound(0)
                If f(r) <> "" Then
                    For Each tmi As ToolStripDropDownItem In OutMenu.DropDownItems
                        If tmi.Text = f(r) AndAlso tmi.Tag = "/f/" Then
                            OutMenu = tmi
                            GoTo jmp
                        End If
                    Next

                    OutMenu = OutMenu.DropDownItems.Add(f(r))
                    OutMenu.Tag = "/f/"
jmp:
                End If
            Next

            Dim mi As ToolStripDropDownItem = OutMenu.DropDownItems.Add(it.DisplayName, Nothing, onClick)
            mi.Tag = it.Path
        Next
    End Sub

    Public Shared Function GetVstInfo(ByVal FilePath As String) As VstInfo
        ' Turns the ":" form into "\" to match paths stored by LoadDrateRix. The lookup ignores
        ' case and returns Nothing if no entry matches.
        If StrComp(Left(FilePath, 3), "gf:", CompareMethod.Text) = 0 Then FilePath = Replace(FilePath, "gf:", "gf\", 1, 1, CompareMethod.Text)

        ' When paths repeat, the first entry in list order is returned.
        For Each it In VSTList
            If StrComp(it.Path, FilePath, CompareMethod.Text) = 0 Then Return it
        Next
        Return Nothing
    End Function

    Private Shared Sub VSTMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mnuClickedItem = CType(sender, MenuItem).Tag
        ' A click on a folder item returns "" rather than the folder marker.
        If mnuClickedItem = "/f/" Then mnuClickedItem = ""
    End Sub

    ''' <summary>
    ''' PresetsPath is left empty when custom presets are skipped or the folder cannot be created.
    ''' Otherwise it is the global presets folder plus the entry's SettingsPath, and the folder is
    ''' created if it is missing.
    ''' </summary>
    Public Shared Sub SetupVSTPresetsPath(ByVal VST As VSTFx, ByVal info As VSTManager.VstInfo)
        If GlobalSettings.VSTSkipCustomPresets Then
            VST.PresetsPath = ""
        Else
            VST.PresetsPath = Util.GetAbsolutePath(GlobalSettings.VSTPresetsPath & "\" & info.SettingsPath, False)

            If Not IO.Directory.Exists(VST.PresetsPath) Then
                Try
                    MkDir(VST.PresetsPath)
                Catch ex As Exception
                    MsgBox("Error creating VST Presets path" & vbNewLine & VST.PresetsPath)
                    VST.PresetsPath = ""
                End Try
            End If
        End If
    End Sub
End Class
