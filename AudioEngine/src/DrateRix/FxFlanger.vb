' Implements a stereo flanger effect for the audio engine's effect chain. Three parameters (LFO
' rate in Hz, base delay in ms and wet/dry mix) are stored normalized in ParamValues and converted
' to real units through MinValues and MaxValues. Every change flows through Program_SetParameter
' into UpdateParamsToEffectFormat, which pushes rounded values into a triangle-LFO delay object
' while holding SyncLockOBJ. Init must run before audio is requested: it sizes Buffer, optionally
' initializes the input chain and initializes the delay object at the engine rate.
' RequestData_Internal then pulls input, runs the delay over a copy and blends that copy with the
' untouched input, while the editor form is refreshed through the evUpdateControls event.
Imports AudioEngine.FxUtil
Namespace DrateRix
Public Class FxFlanger
    Inherits VSTFx

#Region "Local Vars"
    ''' <summary>
    ''' Working values in real units, derived and rounded from ParamValues by
    ''' UpdateParamsToEffectFormat; Mix is also read on the audio path to compute the dry and wet
    ''' gains.
    ''' </summary>
    Public Freq As Double, DelayMS As Double, Mix As Double
    Dim frmFlangerOBJ As frmFlanger
    Dim running As Boolean
    ''' <summary>
    ''' The delay line with a triangle LFO that produces the flanging; it is configured only through
    ''' UpdateParamsToEffectFormat and processes Buffer in place.
    ''' </summary>
    Dim DelayObj As New DelayOBJ_TriangleLFO
    Dim CurProgramIndex As Integer = 0

    ''' <summary>
    ''' Parameter index order used throughout this class: 0 = Freq, 1 = Delay, 2 = Mix; ParamLabels
    ''' gives the unit for the same index.
    ''' </summary>
    Dim ParamNames() As String = New String() {"Freq", "Delay", "Mix"}
    Dim ParamLabels() As String = New String() {"Hz", "MS", "%"}
    ''' <summary>
    ''' Normalized parameter values, indexed like ParamNames; they become real units only through
    ''' MinValues and MaxValues.
    ''' </summary>
    Dim ParamValues(ParamNames.Count) As Single
    Dim ProgramNames() As String = New String() {"Default"}

    ''' <summary>
    ''' Real-unit range per parameter index: Freq 0.1 to 4 Hz, Delay 1 to 4 ms, Mix 0 to 1. Being
    ''' Shared, these ranges can be read without an instance.
    ''' </summary>
    Public Shared MinValues() As Single = New Single() {0.1, 1.0, 0}
    Public Shared MaxValues() As Single = New Single() {4.0, 4.0, 1}

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Fills in the description reported to the host: a two-in, two-out internal effect with its
    ''' own editor and no programs.
    ''' </summary>
    Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)
        EffectType = VST_FX_Type.Flanger
        wSampleRate = SampleRate
        InternalEffect = True

        Me.MidiClock = MidiClock

        MyBase.ObjectID = IDCounter

        Info = New VST_INFO_Class
        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False
        Info.CanReplacingProcess = True
        Info.dllPath = "gf:Flanger"
        Info.effectName = "Flanger"
        Info.effectVersion = 1
        Info.effectWrittenForVstVersion = 2400
        Info.HasEditor = True
        Info.editorWidth = 310
        Info.editorHeight = 80
        Info.HasTail = True
        Info.isInstrument = False
        Info.numInputs = 2
        Info.numOutputs = 2
        Info.numParams = ParamNames.Count
        Info.numPrograms = 0
        Info.productName = "Northwind Flanger"
        Info.vendorName = "Northwind Audio"
        Info.usesProgramChunks = False

        Me.DisplayName = Info.effectName

        ' Defaults of 1.5 Hz, 1 ms and 50% mix; each goes through Program_SetParameter, so the
        ' delay object already holds these settings before Init runs.
        Program_SetDeNormalizedParameter(0, 1.5)
        Program_SetDeNormalizedParameter(1, 1)
        Program_SetDeNormalizedParameter(2, 0.5)

    End Sub


#End Region

    ''' <summary>
    ''' Creates the editor form only when wEditorForm is empty; later calls only show it if it is
    ''' hidden and bring it to the front. Controls are loaded from the current parameters only on
    ''' the call that created the form.
    ''' </summary>
    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        Dim Initializing As Boolean = False

        If Me.wEditorForm Is Nothing Then
            Me.frmFlangerOBJ = New frmFlanger
            Me.wEditorForm = Me.frmFlangerOBJ
            Me.wEditorForm.VST = Me
            Me.frmFlangerOBJ.VSTFlanger = Me
            Me.wEditorForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.wEditorForm.MaximizeBox = False

            If Info.HasEditor Then

            Else 'Create a form to hold the plugin UI
                Me.wEditorForm = New frmVSTHolder
                Me.wEditorForm.VST = Me
                Me.wEditorForm.CreateGUI(Me)
            End If

            If OwnerForm IsNot Nothing Then
                'Center form within parent
                Me.wEditorForm.Left = OwnerForm.Left + OwnerForm.Width / 2 - Me.wEditorForm.Width / 2
                Me.wEditorForm.Top = OwnerForm.Top + OwnerForm.Height / 2 - Me.wEditorForm.Height / 2
            End If

            Me.wEditorForm.Text = Me.DisplayName
            If Bypass = True Then
                Me.wEditorForm.btnBypass.Checked = True
            End If

            Initializing = True

        End If

        If Not Me.wEditorForm.Visible Then

            If Owner IsNot Nothing Then
                Me.wEditorForm.Show(Owner)
            Else
                Me.wEditorForm.Show()
            End If

        End If

        Me.wEditorForm.BringToFront()

        If Initializing Then UpdateControls()
    End Sub

#Region "Programas & Parameters"
    ''' <summary>
    ''' Index and value are not used; any parameter change recomputes all three working values.
    ''' </summary>
    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        UpdateParamsToEffectFormat()
    End Sub

    ''' <summary>
    ''' Converts the normalized values to real units, rounds Freq and Delay to 0.01 and Mix to
    ''' 0.0001, and copies them to the delay object together with fixed settings. It runs on every
    ''' parameter change and from Init.
    ''' </summary>
    Private Sub UpdateParamsToEffectFormat()

        SyncLock SyncLockOBJ
            ' Saved so the delay object's derived values are recomputed only when the delay length
            ' actually changed.
            Dim PrevDelayMS As Double = Me.DelayMS
            Me.Freq = Math.Round(Program_GetDeNormalizedParamValue(0), 2)
            Me.DelayMS = Math.Round(Program_GetDeNormalizedParamValue(1), 2)
            Me.Mix = Math.Round(Program_GetDeNormalizedParamValue(2), 4)

            ' A delay outside 1 to 4 ms is reset to 1 ms and written back to ParamValues. That
            ' write calls Program_SetParameter and so re-enters this method on the same thread;
            ' SyncLock is re-entrant for the thread that owns it, and the nested pass reads back
            ' the 1 ms value.
            If Me.DelayMS < 1 OrElse Me.DelayMS > 4 Then
                Me.DelayMS = 1
                Program_SetDeNormalizedParameter(1, 1)
            End If

            DelayObj.DelayMS_L = Me.DelayMS
            DelayObj.DelayMS_R = Me.DelayMS
            DelayObj.LFO_Frec = Me.Freq
            ' Feedback, internal dry mix and LFO depth are fixed, not user parameters. The
            ' internal dry mix is 0 because the dry signal is blended later in
            ' RequestData_Internal from the untouched input.
            DelayObj.FeedbackFactor_L = 0.2
            DelayObj.FeedbackFactor_R = 0.2
            DelayObj.DryMix_L = 0
            DelayObj.DryMix_R = 0
            DelayObj.LFO_DelayPercentage = 0.4


            'Delay was changed, so recalculate complex parameters
            If PrevDelayMS <> Me.DelayMS Then DelayObj.UpdateParamsToEffectFormat(True)

            DelayObj.UseLFO = True
            DelayObj.GlobalVolume = 1

        End SyncLock

    End Sub

#End Region

#Region "Data Processing"
    ''' <summary>
    ''' Produces RequestedSamples frames of flanged audio in Buffer. In request mode the input chain
    ''' is asked first, and a failure there is passed on as False.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        Dim Mix2 As Double, DryMix2 As Double, WetMix2 As Double

        If workMode = workMode_Enum.RequestData Then
            'Request data to the audio engine
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then
                Return RequestDataResult.False
            End If
        End If

        ' Buffer receives a copy of the input so the delay can work on it in place while
        ' InputObj.Buffer keeps the dry signal for the final blend; when bypassed, the copy is
        ' returned unchanged.
        Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
        If Me.wByPass Then Return RequestDataResult.Valid


        ' Mix (0 to 1) is halved, so the wet share is at most 0.5, and both gains are scaled by
        ' 1.25. Mix 0 gives dry 1.25 and wet 0; Mix 1 gives 0.625 each, which Math.Round (ties to
        ' even) makes 0.62.
        Mix2 = Mix * 0.5
        DryMix2 = Math.Round((1 - Mix2) * 1.25, 2)
        WetMix2 = Math.Round(Mix2 * 1.25, 2)

        DelayObj.ProcessDataReplace(Buffer, RequestedSamples)

        ' Passes the dry input and the flanged Buffer together with their gains; the count covers
        ' two channels of RequestedSamples each.
        FxUtil.Functions.SumBuffers(InputObj.Buffer, Buffer, RequestedSamples * 2, DryMix2, WetMix2)

    End Function
#End Region

    Public Overrides Function LoadVST(ByVal dllPath As String) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Must run before processing. It sizes Buffer for BufferSize_Samples frames on at least two
    ''' channels (for example, 512 samples on 2 outputs gives an upper bound of 1024), and
    ''' initializes the input chain only when asked to. It then initializes the delay object at the
    ''' engine rate and pushes the current parameters into it again.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean

        Me.wBufferSize = BufferSize_Samples
        Me.wSampleRate = EngineSampleRate

        Dim NewBufferSize As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then NewBufferSize = BufferSize_Samples * 2
        ReDim Buffer(NewBufferSize)

        If workMode = workMode_Enum.RequestData Then
            'requestdata mode
            If InitNextChildObj Or InitializeInputs Then
                'Init input objects
                If InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                    ErrorString = "Error starting InputObj"
                    Return (False)
                End If
            End If
        End If

        DelayObj.Init(EngineSampleRate)
        UpdateParamsToEffectFormat()

        Return True
    End Function
    ''' <summary>
    ''' Start and Stop forward to the delay object and set the running flag to match.
    ''' </summary>
    Public Overrides Function [Start]() As Boolean
        DelayObj.Start()
        running = True

        Return (True)
    End Function
    Public Overrides Function [Stop]() As Boolean
        DelayObj.Stop()
        running = False

        Return (True)
    End Function
    ''' <summary>
    ''' Only a permanent release closes and drops the flanger editor; a temporary release leaves it
    ''' open.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If TemporaryRelease = False Then
            If frmFlangerOBJ IsNot Nothing Then
                frmFlangerOBJ.Close()
                frmFlangerOBJ = Nothing
            End If
        End If
        Return True
    End Function

#Region "Program management"
    Public Event evUpdateControls()

    ''' <summary>
    ''' Reports Info.numPrograms, which the constructor sets to 0.
    ''' </summary>
    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Info.numPrograms
        End Get
    End Property
    ''' <summary>
    ''' Stores the index only; no parameter values change.
    ''' </summary>
    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        CurProgramIndex = Index
        UpdateControls()
    End Sub


    Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Integer
        Get
            Return CurProgramIndex
        End Get
    End Property

    Public Overrides ReadOnly Property Program_TotalParams() As Integer
        Get
            Return Info.numParams
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored normalized value; use Program_GetDeNormalizedParamValue to get Hz, ms or
    ''' the mix fraction.
    ''' </summary>
    Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
        Get
            Return ParamValues(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetProgramName(ByVal Index As Integer) As String
        Get
            Return ProgramNames(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetCurrentProgramName() As String
        Get
            Return ProgramNames(CurProgramIndex)
        End Get
    End Property

    ''' <summary>
    ''' Expects a normalized value. Storing it, recomputing the working values and raising
    ''' evUpdateControls happen in that order, so the editor reads values that already match the
    ''' effect.
    ''' </summary>
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        ParamValues(Index) = Param
        ParamChanged(Index, Param)
        UpdateControls()
    End Sub

    Public Overrides ReadOnly Property Program_GetParamName(ByVal Index As Integer) As String
        Get
            Return ParamNames(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetParamLabel(ByVal Index As Integer) As String
        Get
            Return ParamLabels(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetParamDisplay(ByVal Index As Integer) As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Function Program_BeginSetProgram() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Clamps the stored Delay value to the normalized range 0 to 1 before recomputing, then
    ''' refreshes the editor.
    ''' </summary>
    Public Overrides Sub Program_EndSetProgram()
        ParamValues(1) = Math.Min(Math.Max(ParamValues(1), 0.0F), 1.0F)
        UpdateParamsToEffectFormat()
        UpdateControls()
    End Sub

    ''' <summary>
    ''' Raised only when the plugin reports an editor, which the constructor sets to True.
    ''' </summary>
    Private Sub UpdateControls()
        If Info.HasEditor Then RaiseEvent evUpdateControls()
    End Sub

#End Region

#Region "Parameters de/normalization"
    ''' <summary>
    ''' Takes a real-unit value for the given index and stores it normalized against that index's
    ''' MinValues and MaxValues; everything after that is Program_SetParameter's work.
    ''' </summary>
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        Me.Program_SetParameter(Index, FxUtil.Functions.NormalizeValue(Param, Me.MinValues(Index), Me.MaxValues(Index)))
    End Sub


    ''' <summary>
    ''' The inverse of Program_SetDeNormalizedParameter: converts the stored normalized value back
    ''' to real units using the same per-index range.
    ''' </summary>
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return FxUtil.Functions.DeNormalizeValue(Me.Program_GetParamValue(Index), Me.MinValues(Index), Me.MaxValues(Index))
        End Get
    End Property
#End Region

End Class
End Namespace
