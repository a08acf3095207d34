' Saves a channel's effect chain as a named template and rebuilds it on a channel later.
' SaveChannelEffects writes each effect's settings to Path\Name.<index> and serializes the list of
' effect paths to Path\Name.xml. LoadChannelEffects reads the settings back by the same index,
' after EffectTemplateList has deserialized the XML and set Name and Path from the file's
' location. EAM_LoadSingleEffect leaves one instance of a given effect on a channel, then loads
' its settings or opens its editor. Both loaders raise the inserts update at the end, and they
' sort the channel's effects under the channel lock, except after a clearfx load.
Imports AudioEngine

Public Class EffectTemplateClass
    Public EffectsPath As New List(Of String)
    ''' <summary>
    ''' Name and Path are not serialized. They come from the XML file's folder and base name, so
    ''' they must be set before SaveChannelEffects or LoadChannelEffects is called.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Name As String
    <Xml.Serialization.XmlIgnore()> Public Path As String

    Public Function SaveChannelEffects(ByVal wChn As AudioChannel) As Boolean
        If Name = "" Or Path = "" Then Throw New Exception("EffectTemplateClass::SaveChannelEffects - Path/name not set")
        If Not IO.Directory.Exists(Path) Then
            Try
                IO.Directory.CreateDirectory(Path)
            Catch ex As Exception
                Throw New Exception("EffectTemplateClass::SaveChannelEffects - Error creating path: " & Path)
            End Try
        End If

        ' The settings file index matches the effect's position in EffectsPath. For Name "Mix",
        ' the second effect is written to "Mix.1", and LoadChannelEffects reads "Mix.1" for
        ' EffectsPath(1).
        EffectsPath.Clear()
        For tmp = 0 To wChn.AudioEngineChannel.FXList.Count - 1
            EffectsPath.Add(wChn.AudioEngineChannel.FXList.Item(tmp).Info.dllPath)
            wChn.AudioEngineChannel.FXList.Item(tmp).Program_SaveToFile(Path & "\" & Name & "." & tmp)
        Next

        Return Util.SerializeOBJ_ToFile(Path & "\" & Name & ".xml", Me)
    End Function

    ''' <summary>
    ''' Paths match without regard to case, and a "gf:" prefix counts as "gf\". When several
    ''' matching effects are on the channel, the last one found is kept and the earlier ones are
    ''' removed. When none is found, a new effect is created and loaded. It returns False when the
    ''' channel does not exist or the effect cannot be created or loaded.
    ''' </summary>
    Public Shared Function EAM_LoadSingleEffect(ByVal Project As ProjectClass, ByVal ChannelID As Long, ByVal EffectName As String, ByVal SettingsPath As String, ByVal ShowWindowOnly As Boolean, ByVal OwnerForm As Form) As Boolean
        Dim oChn As AudioChannel = Project.AudioChannel(ChannelID)
        If Not oChn Is Nothing Then
            Dim targetFX As VSTFx = Nothing
            Dim EffectNameR As String = Replace(EffectName, "gf:", "gf\")
            Dim RemovedFX As New List(Of VSTFx)
            For Each FxObj As VSTFx In oChn.AudioEngineChannel.FXList
                Dim tmpFXName As String = FxObj.Info.dllPath
                If Left(tmpFXName, 3) = "gf:" Then tmpFXName = "gf\" & Right(tmpFXName, Len(tmpFXName) - 3)
                If StrComp(tmpFXName, EffectNameR, CompareMethod.Text) = 0 Then
                    'Remove Duplicate
                    If Not targetFX Is Nothing Then RemovedFX.Add(targetFX)
                    targetFX = FxObj
                End If
            Next
            For Each FxObj As VSTFx In RemovedFX
                Project.Edit.Track.RemoveTrackFX(oChn.ID, FxObj.ObjectID)
            Next
            If targetFX Is Nothing Then
                'Insert Effect
                targetFX = VSTManager.GetVSTObj(EffectNameR, AE.SampleRate, Project.AudioEngine.MidiClock)
                If targetFX Is Nothing Then Return False

                If targetFX.LoadVST(EffectNameR) Then
                    oChn.AddVstToChannel(targetFX, EffectNameR, False)
                Else
                    Return False
                End If
            End If

            ' ShowWindowOnly opens the existing or newly added effect's editor and does not load
            ' SettingsPath.
            If ShowWindowOnly Then
                targetFX.ShowEditor(OwnerForm, OwnerForm)
            Else
                targetFX.Program_LoadFromFile(SettingsPath)
            End If
            
            SortChannelFX(oChn)
            oChn.RaiseEvent_UpdateAllInserts()

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' If a clearfx.txt file is in the template folder, all effects are first stripped from the
    ''' channel. Otherwise only existing effects with the same path as a template effect are
    ''' removed. Each template effect is then added and given its settings. An effect that fails to
    ''' create or load is skipped, but the index still advances, so the later settings files stay
    ''' aligned.
    ''' </summary>
    Public Function LoadChannelEffects(ByVal Project As ProjectClass, ByVal ChannelID As Long) As Boolean
        Dim oChn As AudioChannel = Project.AudioChannel(ChannelID)
        If Not oChn Is Nothing Then
            Dim isclearfx As Boolean = False

            If IO.File.Exists(Path & "\clearfx.txt") Then
                'Clear fx
                While oChn.AudioEngineChannel.FXList.Count > 0
                    Project.Edit.Track.RemoveTrackFX(oChn.ID, oChn.AudioEngineChannel.FXList(0).ObjectID)
                End While
                isclearfx = True
            Else
                For tmp = 0 To EffectsPath.Count - 1
                    Dim EffectPathR As String = Replace(EffectsPath(tmp), "gf:", "gf\")

retry:
                    ' Removing an effect changes FXList during the For Each, so the scan restarts
                    ' from the top after each removal. This loops until no effect with this path
                    ' is left.
                    For Each FxObj As VSTFx In oChn.AudioEngineChannel.FXList
                        Dim tmpFXName As String = FxObj.Info.dllPath
                        If Left(tmpFXName, 3) = "gf:" Then tmpFXName = "gf\" & Right(tmpFXName, Len(tmpFXName) - 3)
                        If tmpFXName = EffectPathR Then
                            Project.Edit.Track.RemoveTrackFX(oChn.ID, FxObj.ObjectID)
                            GoTo retry
                        End If
                    Next
                Next
            End If

            'Add effects
            For tmp2 = 0 To EffectsPath.Count - 1
                Dim EffectPath As String = Replace(EffectsPath(tmp2), "gf:", "gf\")
                Dim vstc As VSTFx = VSTManager.GetVSTObj(EffectPath, AE.SampleRate, Project.AudioEngine.MidiClock)
                If vstc IsNot Nothing AndAlso vstc.LoadVST(EffectPath) Then
                    oChn.AddVstToChannel(vstc, EffectPath, False)

                    vstc.Program_LoadFromFile(Path & "\" & Name & "." & tmp2)
                End If
            Next

            ' After a clearfx load the channel holds only template effects, so they keep the order
            ' they were added in.
            If isclearfx = False Then
                SortChannelFX(oChn)
            End If
            
            oChn.RaiseEvent_UpdateAllInserts()

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The sort is done between LockChannel and UnlockChannel, so other users of the channel lock
    ''' never see FXList halfway through being reordered.
    ''' </summary>
    Private Shared Sub SortChannelFX(ByVal chn As AudioChannel)
        chn.AudioEngineChannel.LockChannel()
        chn.AudioEngineChannel.FXList.Sort()
        chn.AudioEngineChannel.UnlockChannel()
    End Sub
End Class

Public Class EffectTemplateList
    Public Shared Effects As New List(Of EffectTemplateClass)

    ''' <summary>
    ''' Rebuilds Effects from every *.xml under the templates folder. Files that fail to deserialize
    ''' are skipped. Each loaded template gets Path and Name from its file, since these are not
    ''' stored in the XML.
    ''' </summary>
    Public Shared Sub UpdateEffectsList()
        Dim gf As New GetFilesClass
        gf.GetFiles(Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath, False), "*.xml")

        Effects.Clear()
        For Each it In gf.FilesResult
            Dim obj As Object
            If Util.DeSerializeOBJ_FromFile(it, obj) Then
                Dim eff As EffectTemplateClass = obj
                Effects.Add(eff)
                eff.Path = IO.Path.GetDirectoryName(it)
                eff.Name = IO.Path.GetFileNameWithoutExtension(it)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads one template file. It returns Nothing if deserialization fails.
    ''' </summary>
    Public Shared Function GetEffectOBJ(ByVal wPath As String) As EffectTemplateClass
        Dim r As New EffectTemplateClass
        If Util.DeSerializeOBJ_FromFile(wPath, r) Then
            r.Path = IO.Path.GetDirectoryName(wPath)
            r.Name = IO.Path.GetFileNameWithoutExtension(wPath)
            Return r
        End If
        Return Nothing
    End Function
End Class
