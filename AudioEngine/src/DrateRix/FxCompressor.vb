' Implements a built-in stereo compressor that runs inside the engine's pull-based processing
' chain. Parameters are stored normalized in ParamValues, and every write goes through
' Program_SetParameter. That call has UpdateParamsToEffectFormat turn them, while holding
' SyncLockOBJ, into a linear threshold, gain factors and per-sample envelope steps. Init must run
' before processing so the output buffer and the sample-rate-dependent steps match the engine, and
' Start puts the envelope at rest. RequestData_Internal then pulls input, follows a mono detector
' and divides both channels by one shared ratio, while an open editor form is refreshed through
' evUpdateControls.
Imports AudioEngine.FxUtil

Namespace DrateRix


    Public Class FxCompressor

        Inherits VSTFx

        ''' <summary>
        ''' Unit-valued copies of the parameters that UpdateParamsToEffectFormat overwrites from
        ''' ParamValues; processing reads only the derived fields below, so assigning these directly
        ''' has no audible effect and is replaced on the next parameter change.
        ''' </summary>
        Public AttackMS As Single = 6.25
        Public ReleaseMS As Single = 50
        Public Ratio_dB As Single = 2
        Public Threshold_dB As Single = -16
        Public Gain As Single = 0

        ''' <summary>
        ''' Attack and release lengths in samples, rounded from milliseconds at wSampleRate; at
        ''' 44100 Hz the defaults give 6.25 ms × 44.1 = 275.625 → 276 and 50 ms × 44.1 = 2205.
        ''' </summary>
        Private AttackSamples As Integer
        Private ReleaseSamples As Integer
        Private GainFactor As Double

        ''' <summary>
        ''' Linear amplitude compared against the detector; the default -16 dB gives 10^(-16/20) ≈
        ''' 0.158.
        ''' </summary>
        Private Threshold As Double
        Private RatioStep As Double
        Private AttackStep As Double
        Private ReleaseStep As Double
        ''' <summary>
        ''' Envelope position, kept between 1 and 10; CurRatio = 1 + log10(CurStep) ×
        ''' ratioIntensity, so the divisor runs from 1 (no reduction) at CurStep 1 to ratioIntensity
        ''' + 1 at CurStep 10.
        ''' </summary>
        Private CurStep As Double
        Private CurRatio As Double
        ''' <summary>
        ''' Ratio factor minus one, so that log10(10) = 1 at the top of the envelope lands exactly
        ''' on the full ratio factor.
        ''' </summary>
        Private ratioIntensity As Double
        ''' <summary>
        ''' Mean detector magnitude of the most recent processed block; overwritten after every
        ''' non-bypassed block and zeroed by Start and Stop.
        ''' </summary>
        Private avgLinear As Double

        ReadOnly Property CurCompression() As Double
            Get
                Return CurRatio
            End Get
        End Property
        ReadOnly Property Avg_dB() As Double
            Get
                ' Reports only the last block's average, divided by 0.707 before the dB
                ' conversion.
                Return dB_Functions.Get_dB_from_Value(avgLinear / 0.707)
            End Get
        End Property

        Private frmCompressorOBJ As frmCompressor
        Public dbg_DryRightSide As Boolean
        Private dbg_ConsoleOutputCounter As Integer
#Region "Program Parameters"
        Private PreviousSamples(10) As Single
        Private CurProgramIndex As Integer = 0
        Private ParamNames() As String = {"Attack", "Release", "Ratio", "Threshold", "Output Gain"}
        Private ParamLabels() As String = {"ms", "ms", ":1", "dB", "dB"}
        ''' <summary>
        ''' Normalized parameter values, indexed in the same order as ParamNames, MinValues and
        ''' MaxValues.
        ''' </summary>
        Private ParamValues(ParamNames.Count) As Single
        Private ProgramNames() As String = {"Default"}

        ''' <summary>
        ''' Per-index ranges used to convert between normalized values and knob units in both
        ''' directions; shared so editor forms can read them without an instance.
        ''' </summary>
        Public Shared MinValues() As Single = {0.01, 5, 1, -3, -6}
        Public Shared MaxValues() As Single = {60, 1000, 10, -36, 10}
#End Region

#Region "Events"

        Event evUpdateControls()

#End Region


#Region "Constr"


        Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
            MyBase.New(SampleRate, MidiClock)
            EffectType = VST_FX_Type.Compressor

            ' Needed before the default-parameter calls below, which derive sample lengths from
            ' wSampleRate; with 0 they would produce zero lengths and zero divisors for the step
            ' calculation.
            If wSampleRate = 0 Then wSampleRate = 44100
            InternalEffect = True
            Me.MidiClock = MidiClock
            ObjectID = AE.IDCounter
            Info = New VST_INFO_Class

            Info.CanDO_midiProgramNames = False
            Info.CanDO_receiveVstEvents = False
            Info.CanDO_receiveVstMidiEvent = False
            Info.CanReplacingProcess = True

            '-------- Compressor Info ------------
            Info.dllPath = "gf:compressor"
            Info.effectName = "Compressor"
            Info.effectVersion = 1
            Info.effectWrittenForVstVersion = 2400

            Info.HasEditor = True
            Info.editorWidth = 350
            Info.editorHeight = 136

            Info.HasTail = False
            Info.isInstrument = False
            Info.numInputs = 2
            Info.numOutputs = 2


            ' Taken from ParamNames, so it is 5 and tracks that array if parameters are added.
            Info.numParams = ParamNames.Count

            Info.numPrograms = 0

            Info.productName = "Contoso Compressor"
            Info.vendorName = "Contoso Audio"

            Info.usesProgramChunks = False
            Me.DisplayName = Info.effectName

            ' Each default is normalized against MinValues/MaxValues and passed through
            ' Program_SetParameter, so ParamValues and every derived DSP field are populated at
            ' construction, before Init is ever called.
            Program_SetDeNormalizedParameter(0, 6.25) 'ms
            Program_SetDeNormalizedParameter(1, 50) 'ms
            Program_SetDeNormalizedParameter(2, 2) 'ratio
            Program_SetDeNormalizedParameter(3, -16) 'db
            Program_SetDeNormalizedParameter(4, 0) 'db
        End Sub

#End Region

        Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
            ' The sample rate must be stored before UpdateParamsToEffectFormat at the end, because
            ' the attack and release lengths are computed from it.
            Me.wBufferSize = BufferSize_Samples : Me.wSampleRate = EngineSampleRate

            System.Array.Clear(PreviousSamples, 0, PreviousSamples.GetUpperBound(0))

            ' Buffer holds channels in planar blocks, all of channel 0 followed by channel 1, and
            ' is sized for at least two channels because processing always writes two blocks.
            Dim TotalSamples As Integer = BufferSize_Samples * Me.Info.numOutputs

            If Me.Info.numOutputs < 2 Then
                TotalSamples = BufferSize_Samples * 2
            End If

            ReDim Me.Buffer(TotalSamples)

            ' Only in RequestData mode does this effect pull from its inputs, so only then are
            ' they initialized; the side chain is optional and initialized only when present.
            If workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj Or Me.InitializeInputs) Then
                If Not Me.InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
                    Me.ErrorString = "Error starting InputObj" : Return False
                Else
                    If Not Me.SideChainInput Is Nothing AndAlso Not Me.SideChainInput.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
                        Me.ErrorString = "Error starting SideChainInput" : Return False
                    End If
                End If
            End If
            ' Re-derives the sample-dependent fields for the new rate and buffer, which also
            ' returns the envelope to rest.
            Me.UpdateParamsToEffectFormat()

            Return True
        End Function

        Public Overrides Function Start() As Boolean
            ' Resetting the envelope here means the first block after a start begins with no gain
            ' reduction.
            Me.CurRatio = 1#
            Me.CurStep = 1#
            Me.avgLinear = 0

            Return True
        End Function

#Region "DSP"

        ''' <summary>
        ''' Fills Me.Buffer with RequestedSamples frames in the input's planar layout, left block at
        ''' offset 0 and right block at offset RequestedSamples; returns False without touching
        ''' Me.Buffer when the upstream request fails.
        ''' </summary>
        Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult

            If Me.workMode = workMode_Enum.RequestData Then
                If Not Me.InputObj.RequestData(SampleNumber, RequestedSamples) = RequestDataResult.Valid Then Return RequestDataResult.False
            End If

            ' Bypass passes every channel through unchanged; envelope state and avgLinear keep
            ' their last values.
            If Me.wByPass Then 'Copy Directly from buffer & exit
                Array.Copy(Me.InputObj.Buffer, Me.Buffer, RequestedSamples * Me.TotalChannels)
                Return RequestDataResult.Valid
            End If

            Dim AvgSource As Double = 0#

            Dim CurSample As Single
            With Me.InputObj
                ' The detector is |L/2 + R/2|, so equal and opposite channel content cancels and
                ' does not trigger compression; each detector value is also summed into AvgSource
                ' for the block average.
                For SampleI As Integer = 0 To RequestedSamples - 1
                    'Find each channel peak & attenuate in parallel

                    'Find Average of L+R channels, maintain "Polarity" by taking from mono ignoring central offset
                    CurSample = Math.Abs(.Buffer(SampleI) / 2 + .Buffer(SampleI + RequestedSamples) / 2)
                    'Perform input average (from both channels)
                    AvgSource += Math.Abs(CurSample)

                    'Perform compression CALCs

                    If CurSample > Threshold Then ' we need to scale up (x10) since CurRatio grows from 1:1 to x:1: we always attack from 1:1 to progressive higher compression factors
                        CurStep += AttackStep ' Make the following Log calc faster prograssively in time (ON the time axis)
                        ' Worked example with defaults at 44100 Hz: AttackStep = 9/276 ≈ 0.0326,
                        ' so about 276 consecutive samples above threshold carry CurStep from 1 to
                        ' 10; at CurStep ≈ 3.16 log10 gives 0.5 and CurRatio = 1 + 0.5 ×
                        ' ratioIntensity, and clamping at 10 pins the maximum ratio.
                        If CurStep > 10 Then CurStep = 10 : CurRatio = ratioIntensity + 1 Else CurRatio = Math.Log10(CurStep) * ratioIntensity + 1
                    Else
                        ' Below threshold CurStep falls by 9/2205 ≈ 0.00408 per sample with
                        ' defaults, so full release from 10 to 1 takes about 2205 samples, and
                        ' clamping at 1 gives a ratio of exactly 1.
                        CurStep -= ReleaseStep
                        If CurStep < 1 Then CurStep = 1 : CurRatio = 1 Else CurRatio = Math.Log10(CurStep) * ratioIntensity + 1
                    End If

                    ' Both channels are divided by the same CurRatio, keeping their balance, and
                    ' multiplied by the output GainFactor regardless of level.
                    Me.Buffer(SampleI) = .Buffer(SampleI) * GainFactor / CurRatio
                    Me.Buffer(SampleI + RequestedSamples) = .Buffer(SampleI + RequestedSamples) * GainFactor / CurRatio
                Next
            End With

            ' Math.Max keeps an empty request from dividing by zero; AvgSource then stays 0.
            AvgSource = AvgSource / Math.Max(RequestedSamples, 1)
            avgLinear = AvgSource

            ' Debug path that replaces the processed right block with the dry right input, leaving
            ' only the left channel compressed.
            If dbg_DryRightSide Then
                Array.Copy(Me.InputObj.Buffer, RequestedSamples, Me.Buffer, RequestedSamples, RequestedSamples)
            End If

            Return RequestDataResult.Valid

        End Function

        Private Sub OldCompressorCode()
        End Sub

#End Region

#Region "Editor"
        ''' <summary>
        ''' Builds the editor form only on first call and reuses it afterwards; ForceParamUpdate
        ''' makes that first showing push the current parameter values into the controls.
        ''' </summary>
        Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
            Dim ForceParamUpdate As Boolean = False
            If Me.wEditorForm Is Nothing Then
                Me.frmCompressorOBJ = New frmCompressor
                Me.wEditorForm = Me.frmCompressorOBJ
                Me.wEditorForm.VST = Me
                Me.frmCompressorOBJ.VSTCompressor = Me

                Me.wEditorForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
                Me.wEditorForm.MaximizeBox = False

                If Me.Info.HasEditor Then
                    ' The toolstrip height is added so the area below it keeps the editor's
                    ' declared height.
                    Me.wEditorForm.ClientSize = New Size(Me.Info.editorWidth, Me.Info.editorHeight + Me.wEditorForm.ToolStrip1_Height)
                Else
                    Me.wEditorForm.CreateGUI(Me)
                End If

                'Set Form Location Based on owner
                If OwnerForm IsNot Nothing Then
                    ' Centres the editor over the owner form.
                    Me.wEditorForm.Left = OwnerForm.Left + OwnerForm.Width / 2 - Me.wEditorForm.Width / 2
                    Me.wEditorForm.Top = OwnerForm.Top + OwnerForm.Height / 2 - Me.wEditorForm.Height / 2
                End If

                Me.wEditorForm.Text = Me.DisplayName
                If Me.Bypass = True Then Me.wEditorForm.btnBypass.Checked = True

                ForceParamUpdate = True
            End If

            If Not Me.wEditorForm.Visible Then
                If Not Owner Is Nothing Then
                    Me.wEditorForm.Show(Owner)
                Else
                    Me.wEditorForm.Show()
                End If
            End If

            Me.wEditorForm.BringToFront()
            If ForceParamUpdate Then Me.UpdateControls()

        End Sub

        ''' <summary>
        ''' Ignores which parameter changed and re-derives every field, so any single change also
        ''' resets the envelope.
        ''' </summary>
        Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
            Me.UpdateParamsToEffectFormat()
        End Sub
#End Region

#Region "Init/Free"
        Public Overrides Function LoadVST(ByVal dllPath As String) As Boolean
            Return True
        End Function


        Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
            ' A temporary release keeps the editor form alive; only a full release closes and
            ' drops it.
            If TemporaryRelease = False AndAlso Not Me.frmCompressorOBJ Is Nothing Then
                Me.frmCompressorOBJ.Close() : Me.frmCompressorOBJ = Nothing
            End If
            Return True
        End Function


        Public Overrides Function [Stop]() As Boolean
            Me.avgLinear = 0
            Return True
        End Function
#End Region


        ''' <summary>
        ''' Converts all five normalized values to units and derives the DSP fields while holding
        ''' SyncLockOBJ; the threshold check throws after the unit fields are already assigned but
        ''' before any derived field changes.
        ''' </summary>
        Private Sub UpdateParamsToEffectFormat()
            SyncLock Me.SyncLockOBJ
                Me.AttackMS = DeNormalizeValue(Me.ParamValues(0), MinValues(0), MaxValues(0))
                Me.ReleaseMS = DeNormalizeValue(Me.ParamValues(1), MinValues(1), MaxValues(1))
                Me.Ratio_dB = DeNormalizeValue(Me.ParamValues(2), MinValues(2), MaxValues(2))
                Me.Threshold_dB = DeNormalizeValue(Me.ParamValues(3), MinValues(3), MaxValues(3))
                Me.Gain = DeNormalizeValue(Me.ParamValues(4), MinValues(4), MaxValues(4))

                If Me.Threshold_dB > -1 Then Throw New Exception("Invalid Threshold")
                'Moved this here since vst gui is probably NOT constructed yet.. we DSPinit first! (crash!)

                ratioIntensity = dB_Functions.Get_Factor_from_dB(Me.Ratio_dB) - 1

                Me.AttackSamples = AttackMS * wSampleRate / 1000
                Me.ReleaseSamples = ReleaseMS * wSampleRate / 1000

                Me.Threshold = 10 ^ (Me.Threshold_dB / 20)

                Me.GainFactor = dB_Functions.Get_Factor_from_dB(Me.Gain)

                ' 9 is the distance CurStep travels from 1 to 10, so a full attack lasts
                ' AttackSamples samples and a full release ReleaseSamples samples.
                Me.AttackStep = 9 / Me.AttackSamples
                Me.ReleaseStep = 9 / Me.ReleaseSamples

                ' Every parameter update drops the envelope back to no reduction.
                Me.CurRatio = 1
                Me.CurStep = 1

            End SyncLock

        End Sub

#Region "Program Access"


#Region "Programs"

        Public Overrides ReadOnly Property Program_Count() As Integer
            Get
                Return Me.Info.numPrograms
            End Get
        End Property

        Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
            ' Only records the index and refreshes the editor; ParamValues are left as they are.
            Me.CurProgramIndex = Index
            Me.UpdateControls()
        End Sub

        Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Integer
            Get
                Return CurProgramIndex
            End Get
        End Property


#End Region


#Region "Params"

        Public Overrides ReadOnly Property Program_TotalParams() As Integer
            Get
                Return Me.Info.numParams
            End Get
        End Property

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
                Return Me.ProgramNames(CurProgramIndex)
            End Get
        End Property

        ''' <summary>
        ''' Param is a normalized value; it is stored, all derived fields are recomputed, and the
        ''' editor is told to refresh.
        ''' </summary>
        Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
            ParamValues(Index) = Param
            ParamChanged(Index, Param)
            Me.UpdateControls()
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
                ' Returns an empty string for every index.
                Return ""
            End Get
        End Property
#End Region

#Region "Set Program"
        Public Overrides Function Program_BeginSetProgram() As Boolean
            Return True
        End Function

        Public Overrides Sub Program_EndSetProgram()
            Me.UpdateControls()
        End Sub


#End Region

#End Region


        Private Sub UpdateControls()
            ' The event is raised only for effects that declare an editor.
            If Not Me.Info.HasEditor Then Exit Sub
            RaiseEvent evUpdateControls()
        End Sub

        Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
            ' Accepts a value in knob units, such as -16 for the threshold, and normalizes it
            ' against that index's range before storing.
            Me.Program_SetParameter(Index, NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
        End Sub

        Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
            Get
                ' Me(Index) reads the normalized value through the default property and maps it
                ' back to knob units.
                Return DeNormalizeValue(Me(Index), MinValues(Index), MaxValues(Index))
            End Get
        End Property

    End Class

End Namespace
