' Stereo reverb that writes each input sample into circular delay buffers and sums 25 attenuated
' taps in three cascaded stages, low-pass filtering the output of the second and third stages,
' then blends the result with the dry signal. Every parameter change goes through
' Program_SetParameter, which stores the normalized value, and then ParamChanged, which has
' UpdateParamsToEffectFormat rebuild tap positions and buffer sizes under SyncLockOBJ. Init must
' run before processing: it sets the sample rate, computes the filter coefficients in SetupHighCut
' and rebuilds the buffers. RequestData_Internal then handles one block per call, moving the write
' index and every tap position down by one each sample.
Option Explicit On
Imports AudioEngine.AE
Imports AudioEngine.VSTFx
Imports AudioEngine.FXUtil.Functions
Namespace DrateRix
    Public Class FxReverb
        Inherits VSTFx
        ''' <summary>
        ''' Start-up values in display units, applied by the constructor through
        ''' Program_SetDeNormalizedParameter; each lies inside its MinValues/MaxValues range (1.5 in
        ''' 1 to 3 s, 10 in 0 to 30 ms, 0.1 in 0 to 1).
        ''' </summary>
        Private Const Initial_DecayTimeSecs As Double = 1.5
        Private Const Initial_Mix As Double = 0.1
        Private Const Initial_FirstReflectionMS As Double = 10
        ''' <summary>
        ''' UpdateParamsToEffectFormat overwrites this with the Decay Time parameter, and the
        ''' constructor already sets that to 1.5, so 4 never reaches the processing.
        ''' </summary>
        Public DecayTimeSecs As Double = 4
        Public FirstReflectionMS As Double
        Public Mix As Double
        Public LeftDelaySecs As Double = 0.02 'in seconds, for a 48Khz sample rate would mean 960 samples to the left
        ''' <summary>
        ''' Three pairs of circular buffers of one shared power-of-two size: input, first-stage
        ''' output and (filtered second stage plus first stage) output. All are indexed with
        ''' IndexMask.
        ''' </summary>
        Private ReverbBufferL(0) As Single
        Private ReverbBufferR(0) As Single
        Private ReverbBufferL2nd(0) As Single 'AllPass 1st
        Private ReverbBufferR2nd(0) As Single
        Private ReverbBufferL3rd(0) As Single 'AllPass 2nd
        Private ReverbBufferR3rd(0) As Single
        ''' <summary>
        ''' Highest tap index, so each array sized with it holds 25 entries. It is declared before
        ''' those arrays because field initializers run in declaration order.
        ''' </summary>
        Private MaxDelays As Integer = 24
        ''' <summary>
        ''' Read index of each tap in the left buffers. It starts at the tap's delay in samples
        ''' ahead of the write index and steps down with it, so each tap always reads the sample
        ''' written that many samples earlier.
        ''' </summary>
        Private DelayPosition(MaxDelays) As Integer
        ''' <summary>
        ''' Linear gain of each tap, fixed in the constructor and falling from tap 0 to tap 24.
        ''' </summary>
        Private DelayAttenuationFactor(MaxDelays) As Double
        ''' <summary>
        ''' Extra distance added to each tap's index for the right channel. Because the write index
        ''' moves downward, a higher index holds an older sample, so the right channel hears each
        ''' tap later than the left.
        ''' </summary>
        Private leftDelaySamplesOffset(MaxDelays) As Integer
        Private DelayTimeMS() As Double = {0}
        Private frmReverbOBJ As frmReverb
        Private ReverbBufferWriteI As Integer
        Private ReverbBufferWriteIRight As Integer
        Private ReverbBufferWriteILeft As Integer
        Private prevDecayTimeSecs As Double
        Private running As Boolean
        ''' <summary>
        ''' Equals the buffers' upper bound, which is 2^n - 1, so And IndexMask wraps any index,
        ''' negative ones included, into the buffer range.
        ''' </summary>
        Private IndexMask As Integer
        Private leftDelaySamples As Integer
        'HighCut Filter
        Private Gain As Double
        Private Freq As Double
        Private Q As Double
        Private A As Double
        Private w0 As Double ' 2*pi*F/Fs
        Private c As Double ' cos(w0)
        Private s As Double ' sin(w0)
        Private alpha As Double ' s / (2 * Q) ' Q is the window/resonance width
        'coefficients
        Private b0 As Double
        Private b1 As Double
        Private b2 As Double
        Private a0 As Double
        Private a1 As Double
        Private a2 As Double
        'filter memory
        Private Lxmem1 As Double
        Private Lxmem2 As Double
        Private Lymem1 As Double
        Private Lymem2 As Double
        Private Rxmem1 As Double
        Private Rxmem2 As Double
        Private Rymem1 As Double
        Private Rymem2 As Double
        ''' <summary>
        ''' A second, independent set of biquad coefficients and history for the 500 Hz filter that
        ''' follows the third stage.
        ''' </summary>
        Private b_A As Double
        Private b_w0 As Double
        Private b_c As Double
        Private b_s As Double
        Private b_alpha As Double
        'coefficients
        Private b_b0 As Double
        Private b_b1 As Double
        Private b_b2 As Double
        Private b_a0 As Double
        Private b_a1 As Double
        Private b_a2 As Double
        'filter memory
        Private b_Lxmem1 As Double
        Private b_Lxmem2 As Double
        Private b_Lymem1 As Double
        Private b_Lymem2 As Double
        Private b_Rxmem1 As Double
        Private b_Rxmem2 As Double
        Private b_Rymem1 As Double
        Private b_Rymem2 As Double

#Region "Program Settings"
        Private CurProgramIndex As Integer = 0
        ''' <summary>
        ''' Index order here fixes the meaning of parameter indexes 0, 1 and 2 throughout
        ''' ParamChanged, UpdateParamsToEffectFormat and the editor.
        ''' </summary>
        Private ParamNames() As String = {"Decay Time", "1st Reflection", "Mix"}
        Private ParamLabels() As String = {"s", "ms", "%"}
        ''' <summary>
        ''' Holds the normalized values; display units come back through
        ''' Program_GetDeNormalizedParamValue.
        ''' </summary>
        Private ParamValues(System.Linq.Enumerable.Count(ParamNames)) As Single
        ''' <summary>
        ''' Shared so an editor form can set knob ranges without an instance; the index order
        ''' matches ParamNames.
        ''' </summary>
        Public Shared MinValues() As Single = {1.0!, 0.0!, 0.0!}
        Public Shared MaxValues() As Single = {3.0!, 30.0!, 1.0!}
        Private ProgramNames() As String = {"Default"}
        Public Event evUpdateControls()

        Public Overrides ReadOnly Property Program_GetProgramName(ByVal Index As Integer) As String
            Get
                Return ProgramNames(Index)
            End Get
        End Property

        Public Overrides ReadOnly Property Program_Count As Integer
            Get
                Return Info.numPrograms
            End Get
        End Property

        ''' <summary>
        ''' Only records the index and refreshes the editor; no parameter values change with it.
        ''' </summary>
        Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
            CurProgramIndex = Index
            UpdateControls()
        End Sub

        Public Overrides ReadOnly Property Program_CurrentProgramIndex As Integer
            Get
                Return CurProgramIndex
            End Get
        End Property

        Public Overrides ReadOnly Property Program_GetCurrentProgramName As String
            Get
                Return ProgramNames(CurProgramIndex)
            End Get
        End Property

        Public Overrides ReadOnly Property Program_TotalParams As Integer
            Get
                Return Info.numParams
            End Get
        End Property

        ''' <summary>
        ''' Stores the value first because ParamChanged and UpdateParamsToEffectFormat read all
        ''' three parameters back from ParamValues.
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

        Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
            Get
                Return ParamValues(Index)
            End Get

        End Property

        Public Overrides Function Program_BeginSetProgram() As Boolean
            Return True
        End Function

        Public Overrides Sub Program_EndSetProgram()
            UpdateControls()
        End Sub
#End Region

        ''' <summary>
        ''' Raises the event only when the effect declares an editor; handlers read the values back
        ''' through the property getters.
        ''' </summary>
        Private Sub UpdateControls()
            If Info.HasEditor Then
                RaiseEvent evUpdateControls()
            End If
        End Sub

        ''' <summary>
        ''' Converts a display-unit value with NormalizeValue and that index's bounds before storing
        ''' it, so every path ends in Program_SetParameter.
        ''' </summary>
        Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
            Program_SetParameter(Index, NormalizeValue(CSng(Param), MinValues(Index), MaxValues(Index)))
        End Sub

        Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
            Get
                Return DeNormalizeValue(Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
            End Get
        End Property

        Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
            MyBase.New(SampleRate, MidiClock)

            EffectType = VSTFx.VST_FX_Type.Reverb

            wSampleRate = SampleRate
            InternalEffect = True
            Me.MidiClock = MidiClock
            ObjectID = IDCounter
            Info = New VST_INFO_Class
            Info.CanDO_midiProgramNames = False
            Info.CanDO_receiveVstEvents = False
            Info.CanDO_receiveVstMidiEvent = False
            Info.CanReplacingProcess = True
            Info.dllPath = "gf:reverb"
            Info.effectName = "Reverb"
            Info.effectVersion = 1
            Info.effectWrittenForVstVersion = 2400
            Info.HasEditor = True
            Info.editorWidth = 310
            Info.editorHeight = 80
            Info.HasTail = True
            Info.isInstrument = False
            Info.numInputs = 2
            Info.numOutputs = 2
            Info.numParams = System.Linq.Enumerable.Count(ParamNames)
            Info.numPrograms = 0
            Info.productName = "BRIRETO Reverb"
            Info.vendorName = "BRIRETO Software"
            Info.usesProgramChunks = False
            DisplayName = Info.effectName

            ' Spreads 60 dB over the 23 steps between taps: -60/23 is about -2.61 dB per tap,
            ' starting at -3 dB. Tap 24 therefore sits near -65.6 dB.
            Dim TapStep_dB As Double = -(60 / (MaxDelays - 1))
            Dim CurOffset As Double = -3 'in dB
            Dim i As Integer
            For i = 0 To MaxDelays
                ' Converts dB to a linear gain at 6 dB per doubling, e.g. -3 dB gives 2^-0.5,
                ' about 0.707.
                DelayAttenuationFactor(i) = 2 ^ (CurOffset / 6)
                CurOffset += TapStep_dB
            Next

            ' Each call runs ParamChanged, so UpdateParamsToEffectFormat runs here with the
            ' constructor's sample rate. It uses the values already stored, so parameters not yet
            ' set still read back as the denormalized form of 0.
            Program_SetDeNormalizedParameter(0, Initial_DecayTimeSecs)
            Program_SetDeNormalizedParameter(1, Initial_FirstReflectionMS)
            Program_SetDeNormalizedParameter(2, Initial_Mix)
        End Sub

        Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
            Dim IsNewEditorForm As Boolean = False
            ' The form is built only once; later calls only show it again and bring it to the
            ' front.
            If wEditorForm Is Nothing Then
                frmReverbOBJ = New frmReverb
                wEditorForm = frmReverbOBJ
                wEditorForm.VST = Me
                frmReverbOBJ.VSTReverb = Me

                wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
                wEditorForm.MaximizeBox = False
                ' Info.HasEditor is True in the constructor, so the frmReverb editor stays. The
                ' generic holder would replace it only if that flag were cleared.
                If Info.HasEditor Then
                Else
                    wEditorForm = New frmVSTHolder
                    wEditorForm.VST = Me
                    wEditorForm.CreateGUI(Me)
                End If

                If OwnerForm IsNot Nothing Then
                    ' Centres the editor over the owner, e.g. owner Left 100 and Width 800 with
                    ' editor Width 310 gives 100 + 400 - 155 = 345.
                    wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (wEditorForm.Width / 2)
                    wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (wEditorForm.Height / 2)
                End If
                wEditorForm.Text = DisplayName

                If Bypass Then wEditorForm.btnBypass.Checked = True

                IsNewEditorForm = True
            End If

            If Not wEditorForm.Visible Then
                If Owner IsNot Nothing Then
                    wEditorForm.Show(Owner)
                Else
                    wEditorForm.Show()
                End If
            End If

            wEditorForm.BringToFront()
            ' A newly built form gets the current values pushed into its controls once it is
            ' shown.
            If IsNewEditorForm Then
                UpdateControls()
            End If
        End Sub

        ''' <summary>
        ''' Decay time and first reflection change tap delays, so they restart the write index. A
        ''' Mix change still rebuilds the tap table, but from the current write index, and it also
        ''' draws new random right-channel offsets.
        ''' </summary>
        Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
            Dim ResetReadIndexes As Boolean = False

            Select Case Index
                Case 0 'decaytimesecs
                    ResetReadIndexes = True
                Case 1 'reflections
                    ResetReadIndexes = True
                Case 2 'Mix
            End Select
            UpdateParamsToEffectFormat(ResetReadIndexes)
        End Sub

        Private Sub UpdateParamsToEffectFormat(ByVal ResetReadIndexes As Boolean)
            Dim DelayTimeMSperDelay As Double
            Dim CurBufferSize As Integer
            Dim newReverbAtten As Double
            Dim i As Integer
            Dim CurDelayTime As Double
            Dim iDelayTimeMSHiPass As Integer
            Dim iPow As Integer
            Dim NewBufferSize As Integer
            Dim TotalOverallAsync As Double

            ' Rebuilds shared tap tables and may reallocate buffers, so the whole update holds
            ' SyncLockOBJ.
            SyncLock SyncLockOBJ
                DecayTimeSecs = Program_GetDeNormalizedParamValue(0)
                FirstReflectionMS = Program_GetDeNormalizedParamValue(1)
                Mix = Program_GetDeNormalizedParamValue(2) '0 to 1

                ' At 48000 Hz this gives 960 samples of right-channel base offset, and a 10 ms
                ' first reflection gives 480 samples of delay before any tap.
                leftDelaySamples = LeftDelaySecs * wSampleRate
                iDelayTimeMSHiPass = (FirstReflectionMS / 1000) * wSampleRate

                newReverbAtten = (DecayTimeSecs) / MaxDelays
                CurDelayTime = 0
                ' Tap delays grow as i + i², which is 600 at i = 24. Dividing the decay time by
                ' 600 makes the last tap land exactly on the decay time, e.g. 1.5 s gives 2.5 ms
                ' per unit.
                TotalOverallAsync = MaxDelays + (MaxDelays ^ 2)
                DelayTimeMSperDelay = (DecayTimeSecs * 1000) / TotalOverallAsync
                ReDim DelayTimeMS(MaxDelays)

                For i = 0 To MaxDelays
                    ' With 2.5 ms per unit: tap 1 is at 5 ms, tap 2 at 15 ms and tap 24 at 1500
                    ' ms.
                    DelayTimeMS(i) = (i + (i ^ 2)) * DelayTimeMSperDelay
                    ' The position is the first-reflection delay plus the tap delay in samples,
                    ' e.g. at 48000 Hz tap 1 gives 480 + 240 = 720.
                    DelayPosition(i) = iDelayTimeMSHiPass + ((DelayTimeMS(i) / 1000) * wSampleRate)
                    ' Rnd adds up to 30% more, so at 48000 Hz each tap's right offset falls
                    ' between 960 and about 1248 samples. The offsets are drawn again on every
                    ' update.
                    leftDelaySamplesOffset(i) = leftDelaySamples + (Rnd() * (leftDelaySamples * 0.3))
                Next

                ' The last tap's delay in samples, which equals DecayTimeSecs * wSampleRate
                ' because tap 24's delay equals the decay time.
                Dim iDelayTimeMS_FirstStage As Integer = (DelayTimeMS(MaxDelays) / 1000) * wSampleRate

                ' Must cover the farthest read: tap delay plus first reflection plus right offset.
                ' E.g. 1.5 s at 48000 Hz: 72000 + (960 + 480 + 72000) - 1 = 145439.
                NewBufferSize = (DecayTimeSecs * wSampleRate) + (leftDelaySamples + iDelayTimeMSHiPass + iDelayTimeMS_FirstStage) - 1

                If ReverbBufferL Is Nothing Then
                    CurBufferSize = -1
                Else
                    CurBufferSize = ReverbBufferL.GetUpperBound(0)
                End If
                ' Log2 of 145439 is about 17.15, and adding 1 then converting to Integer gives 18,
                ' so the upper bound becomes 2^18 - 1 = 262143. Rounding x + 1 never goes below x
                ' + 0.5, so the bound always covers the requested size.
                iPow = Math.Log(NewBufferSize, 2) + 1
                NewBufferSize = (2 ^ iPow) - 1
                ' Buffers are reallocated, and so zeroed, only when the size changes. Any
                ' reallocation forces a restart of the write index so tap positions match the
                ' fresh buffers.
                If NewBufferSize <> CurBufferSize Then
                    ReDim ReverbBufferL(NewBufferSize)
                    ReDim ReverbBufferR(NewBufferSize)
                    ReDim ReverbBufferL2nd(NewBufferSize)
                    ReDim ReverbBufferR2nd(NewBufferSize)
                    ReDim ReverbBufferL3rd(NewBufferSize)
                    ReDim ReverbBufferR3rd(NewBufferSize)

                    IndexMask = NewBufferSize
                    ResetReadIndexes = True
                End If

                ' After a restart the positions computed above are already relative to write index
                ' 0. Otherwise old audio stays in the buffers.
                If ResetReadIndexes Then
                    ReverbBufferWriteI = 0
                Else
                    ' The buffers and write index are kept, so the tap offsets count from the write index.
                    For i = 0 To MaxDelays
                        ' For example, offset 720 with write index 262000 gives 262720 And 262143
                        ' = 576.
                        DelayPosition(i) = (DelayPosition(i) + ReverbBufferWriteI) And IndexMask
                    Next
                End If
            End SyncLock
        End Sub

        Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
            Dim i As Integer

            ' In pull mode the upstream object must fill its buffer first; any result other than
            ' Valid aborts this block.
            If workMode = workMode_Enum.RequestData AndAlso (InputObj.RequestData(SampleNumber, RequestedSamples) <> AudioEngine.DataFlow_ParentClass.RequestDataResult.Valid) Then Return AudioEngine.DataFlow_ParentClass.RequestDataResult.False

            ' Bypass copies both channels unchanged; the delay buffers and filters are not
            ' advanced.
            If wByPass Then
                Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
                Return AudioEngine.DataFlow_ParentClass.RequestDataResult.Valid
            End If

            Dim i3 As Integer
            Dim i4 As Integer
            Dim ReverbLeft As Double
            Dim ReverbRight As Double
            Dim iLeft As Integer
            Dim iRight As Integer
            Dim myLeftIn As Single
            Dim myRightIn As Single
            Dim AllPass1OutL As Single
            Dim AllPass1OutR As Single
            Dim TotalDelays As Integer
            Dim AllPass1FirstDelay As Integer
            Dim AllPass1LastDelay As Integer
            Dim L_DelayBufferInterval As Integer
            Dim AP3rd_DelayOutL As Single
            Dim AP3rd_DelayOutR As Single
            ' Mix is read once per block, so a change takes effect at the next block. Mix 0.1
            ' gives 10% reverb plus 90% dry signal.
            Dim WetMix As Double = Mix
            Dim DryMix As Double = (1 - WetMix)
            Dim R_DelayBufferInterval As Integer
            Dim F_AP1_DelLeftOut As Single
            Dim F_AP1_DelRightOut As Single

            Dim InBuf As DataFlow_ParentClass = InputObj

            ' Splits the 25 taps with MaxDelays = 24: stage 1 uses taps 0 to 8, stage 2 uses taps
            ' 9 to 15 and stage 3 uses taps 16 to 24.
            TotalDelays = MaxDelays \ 3
            AllPass1FirstDelay = TotalDelays + 1

            L_DelayBufferInterval = TotalDelays + (MaxDelays \ 3)
            AllPass1LastDelay = L_DelayBufferInterval - 1

            R_DelayBufferInterval = MaxDelays

            For i3 = 0 To RequestedSamples - 1

                ' The block is planar: left samples are in 0 to N-1 and right samples in N to
                ' 2N-1. The input is written before the taps are read, so a tap at position 0 (no
                ' first reflection) returns the current sample.
                i4 = i3 + RequestedSamples

                'DataIn
                ReverbBufferL(ReverbBufferWriteI) = InBuf.Buffer(i3)
                ReverbBufferR(ReverbBufferWriteI) = InBuf.Buffer(i4)

                Buffer(i3) = 0
                Buffer(i4) = 0

                myLeftIn = 0
                myRightIn = 0
                ' Stage 1 sums nine delayed, attenuated copies of the input for each channel.
                For i = 0 To TotalDelays
                    iLeft = DelayPosition(i)
                    myLeftIn += ReverbBufferL(iLeft) * DelayAttenuationFactor(i)
                    iRight = iLeft + leftDelaySamplesOffset(i)
                    ' Wrapping after the add matters because the offset can push the index past
                    ' the upper bound.
                    iRight = iRight And IndexMask
                    myRightIn += ReverbBufferR(iRight) * DelayAttenuationFactor(i)
                    ' Subtraction binds tighter than And, so index 0 becomes -1 And 262143 =
                    ' 262143, the top of the buffer.
                    DelayPosition(i) = iLeft - 1 And IndexMask
                Next

                AllPass1OutL = myLeftIn
                AllPass1OutR = myRightIn

                ' Stage 1 output becomes the input of stage 2, which delays it again with its own
                ' taps.
                ReverbBufferL2nd(ReverbBufferWriteI) = myLeftIn
                ReverbBufferR2nd(ReverbBufferWriteI) = myRightIn

                'All pass filter stage 1 (pass delays)
                myLeftIn = 0
                myRightIn = 0
                For i = AllPass1FirstDelay To AllPass1LastDelay
                    iLeft = DelayPosition(i)
                    myLeftIn += ReverbBufferL2nd(iLeft) * DelayAttenuationFactor(i)
                    iRight = iLeft + leftDelaySamplesOffset(i)
                    iRight = iRight And IndexMask
                    myRightIn += ReverbBufferR2nd(iRight) * DelayAttenuationFactor(i)
                    DelayPosition(i) = iLeft - 1 And IndexMask
                Next

                '** High Cut filter **'
                ReverbLeft = ((b0 * myLeftIn) + (b1 * Lxmem1) + (b2 * Lxmem2) - (a1 * Lymem1) - (a2 * Lymem2))

                ' Shifts the history so the next sample sees this sample's input and output as its
                ' first delayed terms.
                Lxmem2 = Lxmem1
                Lxmem1 = myLeftIn
                Lymem2 = Lymem1
                Lymem1 = ReverbLeft

                ReverbRight = ((b0 * myRightIn) + (b1 * Rxmem1) + (b2 * Rxmem2) - (a1 * Rymem1) - (a2 * Rymem2))

                Rxmem2 = Rxmem1
                Rxmem1 = myRightIn
                Rymem2 = Rymem1
                Rymem1 = ReverbRight
                '*********************'

                F_AP1_DelLeftOut = ReverbLeft
                F_AP1_DelRightOut = ReverbRight
                ' Stage 3 re-delays the filtered stage 2 output together with the unfiltered stage
                ' 1 output.
                ReverbBufferL3rd(ReverbBufferWriteI) = F_AP1_DelLeftOut + AllPass1OutL
                ReverbBufferR3rd(ReverbBufferWriteI) = F_AP1_DelRightOut + AllPass1OutR

                'Second set of allpass filters(second reverb set)
                myLeftIn = 0
                myRightIn = 0
                For i = L_DelayBufferInterval To R_DelayBufferInterval
                    iLeft = DelayPosition(i)
                    myLeftIn += ReverbBufferL3rd(iLeft) * DelayAttenuationFactor(i)
                    iRight = iLeft + leftDelaySamplesOffset(i)
                    iRight = iRight And IndexMask
                    myRightIn += ReverbBufferR3rd(iRight) * DelayAttenuationFactor(i)
                    DelayPosition(i) = iLeft - 1 And IndexMask
                Next

                '** High Cut filter **'
                ReverbLeft = ((b_b0 * myLeftIn) + (b_b1 * b_Lxmem1) + (b_b2 * b_Lxmem2) - (b_a1 * b_Lymem1) - (b_a2 * b_Lymem2))

                b_Lxmem2 = b_Lxmem1
                b_Lxmem1 = myLeftIn
                b_Lymem2 = b_Lymem1
                b_Lymem1 = ReverbLeft

                ReverbRight = ((b_b0 * myRightIn) + (b_b1 * b_Rxmem1) + (b_b2 * b_Rxmem2) - (b_a1 * b_Rymem1) - (b_a2 * b_Rymem2))

                b_Rxmem2 = b_Rxmem1
                b_Rxmem1 = myRightIn
                b_Rymem2 = b_Rymem1
                b_Rymem1 = ReverbRight
                '*********************'

                AP3rd_DelayOutL = ReverbLeft
                AP3rd_DelayOutR = ReverbRight

                ' The reverb signal is the sum of all three stage outputs, not only the last one.
                ReverbLeft = AllPass1OutL + F_AP1_DelLeftOut + AP3rd_DelayOutL
                ReverbRight = AllPass1OutR + F_AP1_DelRightOut + AP3rd_DelayOutR

                ' The write index moves down in step with the taps, keeping every tap's delay
                ' constant.
                ReverbBufferWriteI = (ReverbBufferWriteI - 1) And IndexMask

                'add the stuff to the Output-buffer
                Buffer(i3) = (ReverbLeft * WetMix) + InBuf.Buffer(i3) * DryMix
                Buffer(i4) = (ReverbRight * WetMix) + InBuf.Buffer(i4) * DryMix
            Next
            InBuf = Nothing
        End Function

        ''' <summary>
        ''' Built-in effect, so there is no library to load.
        ''' </summary>
        Public Overrides Function LoadVST(ByVal dllPath As String) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Must run before processing and again when the engine's sample rate or block size
        ''' changes, because the filters and buffer sizes depend on both.
        ''' </summary>
        Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
            wBufferSize = BufferSize_Samples
            wSampleRate = EngineSampleRate
            ' Two channels per sample frame, matching the planar layout RequestData_Internal
            ' writes.
            Dim TotalSamples As Integer = BufferSize_Samples * Info.numOutputs
            If Info.numOutputs < 2 Then
                TotalSamples = BufferSize_Samples * 2 ' Pseudo stereo
            End If
            ReDim Buffer(TotalSamples)

            ' Initializes the upstream object only in pull mode and only when asked to. A failure
            ' there stops initialization before any filter or buffer work.
            If workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj Or InitializeInputs) AndAlso InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                ErrorString = "Error starting InputObj"
                Return False
            End If

            ' Both calls read wSampleRate, so it has to be assigned above first.
            SetupHighCut()
            UpdateParamsToEffectFormat(True)

            Return True
        End Function

        ''' <summary>
        ''' Computes two fixed second-order low-pass filters, at 1000 Hz and 500 Hz with Q 1, for
        ''' the current sample rate, and clears their history.
        ''' </summary>
        Public Sub SetupHighCut()

            'HighCut Filter
            Dim FilterFreq As Double = 1000
            Dim FilterQ As Double = 1
            ' At 48000 Hz, w0 = 2π·1000/48000 ≈ 0.1309 rad, which gives c ≈ 0.9914 and alpha ≈
            ' 0.0653.
            Dim FilterW0 As Double = 2 * Math.PI * FilterFreq / wSampleRate
            c = Math.Cos(FilterW0)
            s = Math.Sin(FilterW0)
            alpha = Math.Sin(FilterW0) / (2 * FilterQ)

            ' Low-pass biquad coefficients. After normalizing, the gain at DC is
            ' (b0+b1+b2)/(1+a1+a2) = 2(1-c)/(2-2c) = 1, so low frequencies pass at unity.
            b0 = (1 - c) / 2
            b1 = (1 - c)
            b2 = (1 - c) / 2
            a0 = (1 + alpha)
            a1 = (-2 * c)
            a2 = (1 - alpha)
            'Normalize by a0
            b0 /= a0
            b1 /= a0
            b2 /= a0
            a1 /= a0
            a2 /= a0

            'initialize filter memory 
            Lxmem1 = 0
            Lxmem2 = 0
            Lymem1 = 0
            Lymem2 = 0
            Rxmem1 = 0
            Rxmem2 = 0
            Rymem1 = 0
            Rymem2 = 0

            ' Same formulas at 500 Hz for the filter after stage 3, which therefore cuts more of
            ' the high end than the first filter.
            FilterFreq = 500
            FilterW0 = 2 * Math.PI * FilterFreq / wSampleRate
            b_c = Math.Cos(FilterW0)
            b_s = Math.Sin(FilterW0)
            b_alpha = Math.Sin(FilterW0) / (2 * FilterQ)

            b_b0 = (1 - b_c) / 2
            b_b1 = (1 - b_c)
            b_b2 = (1 - b_c) / 2
            b_a0 = (1 + b_alpha)
            b_a1 = (-2 * b_c)
            b_a2 = (1 - b_alpha)
            'Normalize by a0
            b_b0 /= b_a0
            b_b1 /= b_a0
            b_b2 /= b_a0
            b_a1 /= b_a0
            b_a2 /= b_a0

            'initialize filter memory 
            b_Lxmem1 = 0
            b_Lxmem2 = 0
            b_Lymem1 = 0
            b_Lymem2 = 0
            b_Rxmem1 = 0
            b_Rxmem2 = 0
            b_Rymem1 = 0
            b_Rymem2 = 0
        End Sub

        ''' <summary>
        ''' Clears only the filter history; the delay buffers keep their contents.
        ''' </summary>
        Public Overrides Function Start() As Boolean
            'Clear filter memories
            Lxmem1 = 0
            Lxmem2 = 0
            Lymem1 = 0
            Lymem2 = 0
            Rxmem1 = 0
            Rxmem2 = 0
            Rymem1 = 0
            Rymem2 = 0

            b_Lxmem1 = 0
            b_Lxmem2 = 0
            b_Lymem1 = 0
            b_Lymem2 = 0
            b_Rxmem1 = 0
            b_Rxmem2 = 0
            b_Rymem1 = 0
            b_Rymem2 = 0

            running = True
            Return True
        End Function

        Public Overrides Function [Stop]() As Boolean
            running = False
            Return True
        End Function

        ''' <summary>
        ''' Clearing ReverbBufferL makes the next UpdateParamsToEffectFormat see size -1 and
        ''' reallocate all six buffers. The form stays open on a temporary release.
        ''' </summary>
        Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
            ReverbBufferL = Nothing
            ReverbBufferR = Nothing
            If TemporaryRelease = False AndAlso frmReverbOBJ IsNot Nothing Then
                frmReverbOBJ.Close()
                frmReverbOBJ = Nothing
            End If
            Return True
        End Function
    End Class
End Namespace
