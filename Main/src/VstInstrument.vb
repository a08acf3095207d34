' Keeps a project's list of loaded VST instrument plugins, each an AudioEngine.VSTFx wrapped in a
' VstInstrument that adds its path and names. LoadVSTi loads a plugin and stalls the engine while
' adding it both here and to the engine's VSTInstruments list, then resumes the engine and raises
' VSTi_List_Changed. Instruments are found by ID, which is the VSTFx ObjectID. Their MIDI inputs
' are engine channels, which Get_Midi_Channels maps back to project MidiChannel objects.
Imports AudioEngine

Public Class VstInstruments

    Public wProject As ProjectClass
    Public VSTInstrumentList As New List(Of VstInstrument)

    Public Sub New()
    End Sub
    Public Sub New(ByVal wProject As ProjectClass)
        Me.wProject = wProject
    End Sub
    ''' <summary>
    ''' Linear search returning the first match, or Nothing when no instrument has that ID.
    ''' </summary>
    Public Function GetVSTInstrument(ByVal ID As Long) As VstInstrument
        For Each VST As VstInstrument In VSTInstrumentList
            If VST.ID = ID Then Return VST
        Next
        Return Nothing
    End Function
    Public Event VSTi_List_Changed()
    Public Sub LoadVSTi(ByVal VstPath As String)
        If VstPath = "" Then
            MsgBox("Invalid VST Path", MsgBoxStyle.OkOnly, "Easy audio mixer")
            Exit Sub
        End If
        Dim vstObj As New VSTFx(AE.SampleRate, wProject.AudioEngine.MidiClock)
        ' If the plugin fails to load, nothing changes and no event is raised.
        If vstObj.LoadVST(VstPath) Then
            Dim er As ProjectClass.StallEngineResult = Nothing
            ' The engine list is changed only between StallEngine and ResumeEngine, which share
            ' er.
            wProject.StallEngine(er)
            Dim Info As VSTManager.VstInfo = VSTManager.GetVstInfo(VstPath)
            vstObj.workMode = AudioEngine.VSTFx.workMode_Enum.Instrument
            vstObj.DisplayName = Info.DisplayName
            VSTManager.SetupVSTPresetsPath(vstObj, Info)
            vstObj.ShowEditor(GlobalModule.GlobalModule.frmMainObj, GlobalModule.GlobalModule.frmMainObj)
            AddHandler vstObj.BypassChanged, AddressOf evVSTInstrument_BypassChanged
            Dim Lnk As New VstInstrument
            Lnk.VSTPath = VstPath
            Lnk.DisplayName = Info.DisplayName
            ' OriginalName keeps the plugin's own name even if DisplayName is changed later.
            Lnk.OriginalName = Info.DisplayName
            Lnk.VSTFx = vstObj
            VSTInstrumentList.Add(Lnk)
            wProject.AudioEngine.VSTInstruments.Add(vstObj)
            wProject.ResumeEngine(er)
            RaiseEvent VSTi_List_Changed()
        End If
    End Sub
    Sub Util_RemoveMidiChannelFromVSTi(ByVal InstID As Long, ByVal ChannelID As Long)
        Dim VstLink As VstInstrument = GetVSTInstrument(InstID)
        If VstLink Is Nothing Then Exit Sub
        ' Exit Sub right after RemoveAt stops the loop before it reads past the shortened list.
        ' Only the first matching input is removed, and an unknown instrument ID does nothing.
        For n As Integer = 0 To VstLink.VSTFx.MidiInputs.Count - 1
            Dim Channel As AudioEngine.MidiChannel = VstLink.VSTFx.MidiInputs(n)
            If Channel.ObjectID = ChannelID Then
                VstLink.VSTFx.MidiInputs.RemoveAt(n)
                Exit Sub
            End If
        Next
    End Sub
    Private Sub evVSTInstrument_BypassChanged(ByVal Sender As AudioEngine.VSTFx)

    End Sub
    Public Class VstInstrument
        Public OriginalName As String
        Public DisplayName, VSTPath As String
        Public VSTFx As AudioEngine.VSTFx
        ''' <summary>
        ''' Bypass, ID and Outputs all read through VSTFx, so it must be set first.
        ''' </summary>
        Public Property Bypass As Boolean
            Get
                Return VSTFx.Bypass
            End Get
            Set(ByVal value As Boolean)
                VSTFx.Bypass = Value
            End Set
        End Property
        Public ReadOnly Property ID() As Long
            Get
                Return VSTFx.ObjectID
            End Get
        End Property
        Public ReadOnly Property Outputs As Integer
            Get
                Return VSTFx.Info.numOutputs
            End Get
        End Property
        ''' <summary>
        ''' The result follows the order of VSTFx.MidiInputs. Inputs with no matching project
        ''' channel are skipped, and the inner loop stops at the first match.
        ''' </summary>
        Public Function Get_Midi_Channels(ByVal wProject As ProjectClass) As List(Of MidiChannel)
            Dim L As New List(Of MidiChannel)
            For Each MidiAERef As AudioEngine.MidiChannel In VSTFx.MidiInputs
                Dim MidiAERefID As Long = MidiAERef.ObjectID
                For Each MidiChannel As MidiChannel In wProject.MidiChannels
                    If MidiChannel.AudioEngineChannel.ObjectID = MidiAERefID Then
                        L.Add(MidiChannel)
                        Exit For
                    End If
                Next
            Next
            Return L
        End Function

    End Class
End Class
