' Implements a built-in stereo delay effect with feedback and a dry/wet mix for the audio engine's
' effect chain. Parameters are stored normalized to 0..1 in ParamValues.
' UpdateParamsToEffectFormat converts them through MinValues/MaxValues into sample counts and
' factors, and it runs on each parameter change, at the end of a program load and in Init.
' RequestData_Internal pulls a block from InputObj and runs each channel through its own
' power-of-two circular buffer. Init must run before audio is requested, because it sizes the
' output buffer and the delay lines for the engine sample rate; Free drops the delay lines, so
' Init is needed again afterwards.
Namespace DrateRix
Public Class FxDelay
    Inherits VSTFx

    ''' <summary>
    ''' Circular delay lines, one per channel; whenever allocated their length is a power of two, so
    ''' indexes wrap with IndexMask instead of a modulo.
    ''' </summary>
    Private DelayBufferL() As Single
    Private DelayBufferR() As Single
    ''' <summary>
    ''' Delay length in samples (ms * sample rate / 1000), used as the read offset above the write
    ''' index.
    ''' </summary>
    Private DelayAddPosition_L As Integer
    Private DelayAddPosition_R As Integer
    ''' <summary>
    ''' Wet mix factor 0..1; the dry signal is scaled by one minus this.
    ''' </summary>
    Private DelayAttenuationFactor_L As Double
    Private DelayAttenuationFactor_R As Double
    ''' <summary>
    ''' Delayed sample times feedback, carried from one output sample into the next write, also
    ''' across blocks.
    ''' </summary>
    Private FeedbackSample_L As Single
    Private FeedbackSample_R As Single
    Private FeedbackFactor_L As Double
    Private FeedbackFactor_R As Double
    Private frmDelayOBJ As frmDelay
    ''' <summary>
    ''' Single write index shared by both delay lines; it moves downward through the buffer.
    ''' </summary>
    Private DelayBufferWriteI As Integer
    Private running As Boolean
    ''' <summary>
    ''' Buffer length minus one, e.g. 8191 for 8192 slots, so "And IndexMask" wraps both negative
    ''' and overflowing indexes.
    ''' </summary>
    Private IndexMask As Integer
    Private CurProgramIndex As Integer = 0
    ''' <summary>
    ''' Parameter order is fixed: indexes 0..2 are left, 3..5 are the matching right parameters
    ''' (offset by 3), and 6 links the channels.
    ''' </summary>
    Private ParamNames() As String = {"Left Delay", "Left Delay Feedback", "Left Mix", "Right Delay", "Right Delay Feedback", "Right Mix", "Link"}
    Private ParamLabels() As String = {"MS", "%", "%", "MS", "%", "%", ""}
    Private ParamValues(ParamNames.Count) As Single
    ''' <summary>
    ''' Real-unit range per parameter index: delay 10–3000 ms, feedback 0–0.9, mix and link 0–1.
    ''' </summary>
    Public Shared MinValues() As Single = {10, 0, 0, 10, 0, 0, 0}
    Public Shared MaxValues() As Single = {3000, 0.9, 1, 3000, 0.9, 1, 1}
    Private ProgramNames() As String = {"Default"}
    ''' <summary>
    ''' True between Program_BeginSetProgram and Program_EndSetProgram; it suppresses channel-link
    ''' mirroring so loaded values are not overwritten by their partners.
    ''' </summary>
    Private SettingProgram As Boolean = False

    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)
        Me.EffectType = VST_FX_Type.Delay
        Me.wSampleRate = SampleRate
        Me.InternalEffect = True
        Me.MidiClock = MidiClock
        Me.ObjectID = IDCounter

        Me.Info = New VST_INFO_Class()

        With Me.Info
            .CanDO_midiProgramNames = False
            .CanDO_receiveVstEvents = False
            .CanDO_receiveVstMidiEvent = False
            .CanReplacingProcess = True
            .dllPath = "gf:delay"
            .effectName = "Delay"
            .effectVersion = 1
            .effectWrittenForVstVersion = 2400
            .HasEditor = True
            .editorWidth = 310
            .editorHeight = 80
            .HasTail = True
            .isInstrument = False
            .numInputs = 2
            .numOutputs = 2
            .numParams = ParamNames.Count
            .numPrograms = 0
            .productName = "Contoso Delay"
            .vendorName = "Contoso Audio"
            .usesProgramChunks = False
        End With
        Me.DisplayName = Me.Info.effectName

        'Set Default Values
        Me.ParamValues(0) = AudioEngine.FxUtil.Functions.NormalizeValue(120, FxDelay.MinValues(0), FxDelay.MaxValues(0))
        Me.ParamValues(1) = AudioEngine.FxUtil.Functions.NormalizeValue(0.2F, FxDelay.MinValues(1), FxDelay.MaxValues(1))
        Me.ParamValues(2) = AudioEngine.FxUtil.Functions.NormalizeValue(0.3F, FxDelay.MinValues(2), FxDelay.MaxValues(2))
        Me.ParamValues(3) = AudioEngine.FxUtil.Functions.NormalizeValue(250, FxDelay.MinValues(3), FxDelay.MaxValues(3))
        Me.ParamValues(4) = AudioEngine.FxUtil.Functions.NormalizeValue(0.2F, FxDelay.MinValues(4), FxDelay.MaxValues(4))
        ' The last default goes through the full setter, so UpdateParamsToEffectFormat runs with
        ' every value in place and allocates the delay lines; this relies on wSampleRate being set
        ' above.
        Program_SetDeNormalizedParameter(5, 0.3)
    End Sub

    ''' <summary>
    ''' Creates the editor form on the first call and reuses it afterwards; later calls only show it
    ''' again and bring it to the front.
    ''' </summary>
    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        If Me.DisplayName = "" Then
        End If
        Dim NewEditorCreated As Boolean = False
        If Me.wEditorForm Is Nothing Then
            Me.frmDelayOBJ = New frmDelay()
            Me.wEditorForm = frmDelayOBJ
            Me.wEditorForm.VST = Me
            Me.frmDelayOBJ.VSTDelay = Me
            Me.wEditorForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.wEditorForm.MaximizeBox = False

            If Me.Info.HasEditor = True Then
                'The effect has an editor..
            Else
                'It has no editor.. create a generic one
                Me.wEditorForm = New AudioEngine.frmVSTHolder()
                Me.wEditorForm.VST = Me
                Me.wEditorForm.CreateGUI(Me)
            End If
            If OwnerForm IsNot Nothing Then
                ' Centers the editor over the owner, e.g. an owner at Left 100 that is 800 wide
                ' and a 300-wide editor give 100 + (400 - 150) = 350.
                Me.wEditorForm.Left = OwnerForm.Left + ((OwnerForm.Width / 2) - (Me.wEditorForm.Width / 2))
                Me.wEditorForm.Top = OwnerForm.Top + ((OwnerForm.Height / 2) - (Me.wEditorForm.Height / 2))
            End If

            Me.wEditorForm.Text = Me.DisplayName
            If Me.Bypass = True Then
                Me.wEditorForm.btnBypass.Checked = True
            End If
            NewEditorCreated = True
        End If

        If Me.wEditorForm.Visible = False Then
            If Owner IsNot Nothing Then
                Me.wEditorForm.Show(Owner)
            Else
                Me.wEditorForm.Show()
            End If
        End If
        Me.wEditorForm.BringToFront()

        ' Only a freshly created form is filled with the current parameter values through
        ' evUpdateControls.
        If NewEditorCreated = True Then
            Me.UpdateControls()
        End If
    End Sub

    ''' <summary>
    ''' With link on (value above 0.5), a change to one channel's parameter is copied to the same
    ''' parameter of the other channel, e.g. index 1 (left feedback) also sets index 4. The effect
    ''' values are then recomputed without moving the write index.
    ''' </summary>
    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        If Index <> 6 And ParamValues(6) > 0.5 AndAlso Me.SettingProgram = False Then
            Dim newIndex As Integer
            If Index < 3 Then
                newIndex = Index + 3
            Else
                newIndex = Index - 3
            End If
            Me.ParamValues(newIndex) = newValue
        End If
        Me.UpdateParamsToEffectFormat(False)
    End Sub

    ''' <summary>
    ''' Converts the normalized parameters into the values the audio loop uses, and resizes the
    ''' delay lines when the longest delay needs another power-of-two size. At 44100 Hz, 250 ms
    ''' gives 11025 samples; Log2 is 13.43, plus 1 rounds to 14, so the buffers get 2^14 = 16384
    ''' slots and IndexMask 16383. Resizing clears the buffers and forces the write index back to 0.
    ''' </summary>
    Private Sub UpdateParamsToEffectFormat(ByVal ResetReadIndexes As Boolean)
        Dim OldUB As Integer
        SyncLock (Me.SyncLockOBJ)

            Me.DelayAddPosition_L = Me.Program_GetDeNormalizedParamValue(0) * Me.wSampleRate / 1000
            Me.DelayAddPosition_R = Me.Program_GetDeNormalizedParamValue(3) * Me.wSampleRate / 1000

            Me.DelayAttenuationFactor_L = Me.Program_GetDeNormalizedParamValue(2)
            Me.DelayAttenuationFactor_R = Me.Program_GetDeNormalizedParamValue(5)

            Me.FeedbackFactor_L = Me.Program_GetDeNormalizedParamValue(1)
            Me.FeedbackFactor_R = Me.Program_GetDeNormalizedParamValue(4)
            ' With link on, the right channel uses the left channel's values, whatever the stored
            ' right parameters hold.
            If Me.ParamValues(6) > 0.5 Then
                Me.DelayAddPosition_R = Me.DelayAddPosition_L
                Me.DelayAttenuationFactor_R = Me.DelayAttenuationFactor_L
                Me.FeedbackFactor_R = Me.FeedbackFactor_L
            End If

            Dim MaxDelaySamples As Integer
            MaxDelaySamples = IIf(Me.DelayAddPosition_L > Me.DelayAddPosition_R, Me.DelayAddPosition_L, Me.DelayAddPosition_R)
            Dim NewBufferSize As Integer = Math.Log(MaxDelaySamples, 2) + 1
            NewBufferSize = (2 ^ NewBufferSize) - 1
            ' A missing buffer (first call, or after Free) counts as upper bound -1, so it is
            ' always allocated.
            If Me.DelayBufferL Is Nothing Then
                OldUB = -1
            Else
                OldUB = Me.DelayBufferL.GetUpperBound(0)
            End If
            If NewBufferSize <> OldUB Then
                ReDim Me.DelayBufferL(NewBufferSize)
                ReDim Me.DelayBufferR(NewBufferSize)
                Me.IndexMask = NewBufferSize
                ResetReadIndexes = True
            End If

            If ResetReadIndexes = True Then
                'the buffer read/write index SHOULD NOT be changed if we just want to adjust
                'the params, because else it can create a click in the audio.
                Me.DelayBufferWriteI = 0
            End If


        End SyncLock
    End Sub

    ''' <summary>
    ''' Buffers are planar: for a block of N samples, the left channel fills indexes 0..N-1 and the
    ''' right N..2N-1. A failed input request returns False before the delay state is touched.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        If Me.workMode = AudioEngine.VSTFx.workMode_Enum.RequestData Then
            If Me.InputObj.RequestData(SampleNumber, RequestedSamples) <> DataFlow_ParentClass.RequestDataResult.Valid Then Return DataFlow_ParentClass.RequestDataResult.[False]
        End If
        'Filter the data
        If Me.wByPass = True Then
            Array.Copy(Me.InputObj.Buffer, Me.Buffer, RequestedSamples * Me.TotalChannels)
            Return DataFlow_ParentClass.RequestDataResult.Valid
        End If

        Dim LR As Integer
        Dim RR As Integer
        Dim RequestedSamplesDec As Integer = RequestedSamples - 1
        Dim att_L As Double = 1 - Me.DelayAttenuationFactor_L
        Dim att_R As Double = 1 - Me.DelayAttenuationFactor_R
        ' Read positions sit DelayAddPosition samples above the write index; both move down by one
        ' per sample, so each slot read was written that many samples earlier. E.g. write index
        ' 10, delay 5292, mask 8191: reading starts at 5302.
        LR = (Me.DelayBufferWriteI + Me.DelayAddPosition_L) And Me.IndexMask
        RR = (Me.DelayBufferWriteI + Me.DelayAddPosition_R) And Me.IndexMask

        Dim SampleOffset As Integer
        With Me.InputObj
            For SampleN As Integer = 0 To RequestedSamplesDec
                SampleOffset = SampleN + RequestedSamples
                ' Input plus the previous feedback sample is written first; the read below then
                ' takes the sample from one delay length ago.
                Me.DelayBufferL(Me.DelayBufferWriteI) = .Buffer(SampleN) + Me.FeedbackSample_L
                Me.DelayBufferR(Me.DelayBufferWriteI) = .Buffer(SampleOffset) + Me.FeedbackSample_R
                Me.DelayBufferWriteI = (Me.DelayBufferWriteI - 1) And Me.IndexMask

                ' With feedback at most 0.9, each repeat is at most 90% of the one before, so the
                ' echo tail decays.
                Me.FeedbackSample_L = Me.DelayBufferL(LR) * Me.FeedbackFactor_L
                ' Wet/dry mix: with mix 0.3, out = 0.3 * delayed + 0.7 * input.
                Me.Buffer(SampleN) = Me.DelayBufferL(LR) * Me.DelayAttenuationFactor_L + .Buffer(SampleN) * att_L
                Me.FeedbackSample_R = Me.DelayBufferR(RR) * Me.FeedbackFactor_R
                Me.Buffer(SampleOffset) = Me.DelayBufferR(RR) * Me.DelayAttenuationFactor_R + .Buffer(SampleOffset) * att_R

                'Update Read/Write Pointer
                LR = (LR - 1) And Me.IndexMask
                RR = (RR - 1) And Me.IndexMask
            Next
        End With

        Return DataFlow_ParentClass.RequestDataResult.Valid
    End Function

    ''' <summary>
    ''' An internal effect has no DLL to load, so loading always reports success.
    ''' </summary>
    Public Overrides Function LoadVST(ByVal dllPath As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The output buffer holds one block per channel with at least two channels, e.g. 512 samples *
    ''' 2 outputs = 1024. The input chain is initialized only in request mode, and only when asked
    ''' to or when InitializeInputs is set. The final call re-derives the delay values for the
    ''' engine sample rate and resets the write index.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        Me.wBufferSize = BufferSize_Samples
        Me.wSampleRate = EngineSampleRate


        Dim TotalSamples As Integer = BufferSize_Samples * (Me.Info.numOutputs)
        If Me.Info.numOutputs < 2 Then
            TotalSamples = BufferSize_Samples * 2
        End If
        ReDim Me.Buffer(TotalSamples)

        If ((Me.workMode = AudioEngine.VSTFx.workMode_Enum.RequestData) AndAlso (InitNextChildObj Or Me.InitializeInputs)) Then
            'Initialize InputObj:
            If Me.InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                MyBase.ErrorString = "Error starting InputObj"
                Return False
            End If
        End If

        Me.UpdateParamsToEffectFormat(True)

        Return True
    End Function

    ''' <summary>
    ''' Clears the carried feedback so a restart does not inject the last sample of the previous
    ''' run; the delay buffer contents are kept.
    ''' </summary>
    Public Overrides Function Start() As Boolean
        Me.FeedbackSample_L = 0
        Me.FeedbackSample_R = 0
        Me.running = True
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        Me.running = False
        Return True
    End Function

    ''' <summary>
    ''' Always drops both delay lines; a temporary release keeps the editor form, and only a full
    ''' release closes it.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        Me.DelayBufferL = Nothing
        Me.DelayBufferR = Nothing
        If TemporaryRelease = False Then
            If Me.frmDelayOBJ IsNot Nothing Then
                Me.frmDelayOBJ.Close()
                Me.frmDelayOBJ = Nothing
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Raised by UpdateControls so the editor can refresh its controls from the parameter values.
    ''' </summary>
    Public Event evUpdateControls()

    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Me.Info.numPrograms
        End Get
    End Property

    ''' <summary>
    ''' Only records the index and refreshes the editor; the parameter values are left as they are.
    ''' </summary>
    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        Me.CurProgramIndex = Index
        Me.UpdateControls()
    End Sub

    Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Integer
        Get
            Return Me.CurProgramIndex
        End Get
    End Property

    Public Overrides ReadOnly Property Program_TotalParams() As Integer
        Get
            Return Me.Info.numParams
        End Get
    End Property

    Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
        Get
            Return Me.ParamValues(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetProgramName(ByVal Index As Integer) As String
        Get
            Return Me.ProgramNames(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetCurrentProgramName() As String
        Get
            Return Me.ProgramNames(Me.CurProgramIndex)
        End Get
    End Property

    ''' <summary>
    ''' Param is a normalized 0..1 value. Storing it, applying the link, recomputing and refreshing
    ''' happen in that order on every call, also during a program load.
    ''' </summary>
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        Me.ParamValues(Index) = Param
        Me.ParamChanged(Index, Param)
        Me.UpdateControls()
    End Sub

    Public Overrides ReadOnly Property Program_GetParamName(ByVal Index As Integer) As String
        Get
            Return Me.ParamNames(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetParamLabel(ByVal Index As Integer) As String
        Get
            Return Me.ParamLabels(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetParamDisplay(ByVal Index As Integer) As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Function Program_BeginSetProgram() As Boolean
        Me.SettingProgram = True
        Return True
    End Function

    ''' <summary>
    ''' Mirroring resumes and the effect values are recomputed once more from the whole loaded set.
    ''' </summary>
    Public Overrides Sub Program_EndSetProgram()
        Me.SettingProgram = False
        Me.UpdateParamsToEffectFormat(False)
        Me.UpdateControls()
    End Sub

    Private Sub UpdateControls()
        If Me.Info.HasEditor Then
            RaiseEvent evUpdateControls()
        End If
    End Sub

    ''' <summary>
    ''' Takes a value in real units (e.g. milliseconds) and stores it normalized through that
    ''' index's range.
    ''' </summary>
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        Me.Program_SetParameter(Index, AudioEngine.FxUtil.Functions.NormalizeValue(Param, FxDelay.MinValues(Index), FxDelay.MaxValues(Index)))
    End Sub

    ''' <summary>
    ''' Maps the stored 0..1 value back to real units with the same per-index range.
    ''' </summary>
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return AudioEngine.FxUtil.Functions.DeNormalizeValue(Me.Program_GetParamValue(Index), FxDelay.MinValues(Index), FxDelay.MaxValues(Index))
        End Get
    End Property
End Class

End Namespace
