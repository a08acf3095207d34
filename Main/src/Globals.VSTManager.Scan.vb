Imports AudioEngine

Partial Public Class VSTManager

    Partial Public Class VstInfo
        ''' <summary>
        ''' What the plug-in reports of itself: name, product, instrument or effect.
        ''' </summary>
        Public VstINFO As VSTFx.VST_INFO_Class
    End Class

    ''' <summary>
    ''' Fills VSTList with the built-in effects and with the plug-in DLLs found under the folders of
    ''' GlobalSettings.VSTPath (each DLL is loaded once to read its Info), then builds the effects
    ''' menu, with its "Copy from" submenu, and the instruments menu from that list.
    ''' </summary>
    Public Shared Sub ScanVSTs()
        VSTList.Clear()
        LoadDrateRix()

        Dim clock As New MidiClock(New Object)
        For Each Folder As String In GlobalSettings.VSTPath
            Dim Root As String = Util.GetAbsolutePath(Folder, False)
            If Not IO.Directory.Exists(Root) Then Continue For

            For Each dll As String In IO.Directory.GetFiles(Root, "*.dll", IO.SearchOption.AllDirectories)
                Dim vi As New VstInfo
                With vi
                    .Path = dll
                    .FileSize = CInt(New IO.FileInfo(dll).Length)
                    .RelativeFolderPath = Mid(IO.Path.GetDirectoryName(dll), Len(Root) + 2)
                    .SettingsPath = IO.Path.GetFileNameWithoutExtension(dll)
                    .Enabled = True
                    ' A DLL that is no VST plug-in, or that can't load here, stays listed as invalid.
                    Dim fx As New VSTFx(AE.SampleRate, clock)
                    Try
                        .Valid = fx.LoadVST(dll)
                        If .Valid Then .VstINFO = fx.Info
                        fx.Free(False)
                    Catch ex As Exception
                        .Valid = False
                    End Try
                    If .VstINFO Is Nothing Then
                        .VstINFO = New VSTFx.VST_INFO_Class
                        .VstINFO.effectName = .SettingsPath
                    End If
                End With
                VSTList.Add(vi)
            Next
        Next

        VstFXContextMenu.MenuItems.Clear()
        CreateVSTMenu(True, VstFXContextMenu)
        VstFXContextMenu.MenuItems.Add("-")
        mnuCopy = VstFXContextMenu.MenuItems.Add("Copy from")

        VstInstrumentsContextMenu.MenuItems.Clear()
        CreateVSTMenu(False, VstInstrumentsContextMenu)

        ' Instruments > Load: its items' Tag is the path that frmMain.VSTLoadInstrument_Click loads.
        frmMainObj.mnuInst_Load.DropDownItems.Clear()
        CreateVSTMenu2(False, frmMainObj.mnuInst_Load, AddressOf frmMainObj.VSTLoadInstrument_Click)
    End Sub

End Class
