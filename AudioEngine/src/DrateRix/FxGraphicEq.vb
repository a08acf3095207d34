' Implements a built-in stereo graphic equaliser: ten fixed-frequency peaking filters, an optional
' high-pass stage (low cut), an optional low-pass stage (high cut) and an overall output gain.
' Parameters are stored normalized in ParamValues and converted back to dB, Hz or kHz through
' MinValues/MaxValues. Every parameter change runs UpdateParamsToEffectFormat under SyncLockOBJ,
' which rebuilds per-slot biquad coefficients and the ValidBands list of active slots: 0–9 are the
' peaking bands, 10 is the low cut and 11 is the high cut. RequestData_Internal pulls a block from
' InputObj, scales it by the gain and runs each active slot over the whole block in place, keeping
' filter history between calls. Init sets the block size and sample rate that the coefficients
' depend on, and Start clears the filter history.
Imports GUIControls
Imports AudioEngine.FxUtil.Functions

Namespace DrateRix
''' <summary>
''' Native VST class - Description: Graphic EQ
''' </summary>

Public Class FxGraphicEq
    Inherits VSTFx

#Region " __________ DSP ALGORITHIM LEVEL __________ "

#Region " Param Definitions "
    ' Parameter Table: 
    ' 
    'Param Name                    Min         Max         Default
    '____________________________________________________________________________________________________
    '
    'LowCut Enabled                 0           1           0
    'LowCutFreq                     40          1000        60
    'Freq1 Gain                     -12         12          0
    'Freq2 Gain                     -12         12          0
    'Freq3 Gain                     -12         12          0
    'Freq4 Gain                     -12         12          0
    'Freq5 Gain                     -12         12          0
    'Freq6 Gain                     -12         12          0
    'Freq7 Gain                     -12         12          0
    'Freq8 Gain                     -12         12          0
    'Freq9 Gain                     -12         12          0
    'Freq10 Gain                    -12         12          0
    'HiCut Enabled                  0           1           0
    'HiCutFreq                      1           18          8
    'Gain                           -12         12          0


#End Region

#Region " Values Constants "
' Value constants: 
    ' 
	Const Params_HiCut_Enabled = 12
	''' <summary>
	''' HiCutFreq is stored in kHz; UpdateParamsToEffectFormat multiplies it by 1000, so the default
	''' of 8 gives an 8000 Hz cutoff.
	''' </summary>
	Const Params_HiCut_Frequency = 13
	''' <summary>
	''' The master gain in dB is applied to the input before any filter, so every filter stage sees
	''' the already scaled signal.
	''' </summary>
	Const Params_Gain = 14
	''' <summary>
	''' The names the project importer gives the first two parameter indices.
	''' </summary>
	Public Enum FxGraphicEQParameters
		fWidth_Param = 0
		mMode_Param = 1
	End Enum

#End Region

    ''' <summary>
    ''' Centre frequencies in Hz of the peaking bands; band Band is driven by parameter Band + 2, so
    ''' 1000 Hz (Band 5) uses "Freq6 Gain".
    ''' </summary>
    Public Shared Freqs() As Double = {32, 62, 125, 250, 500, 1000, 2000, 4000, 8000, 16000}
    ''' <summary>
    ''' The gain in dB each peaking band's coefficients were last built for; a band is recomputed
    ''' only when its current gain differs from this, and clearing it forces a rebuild.
    ''' </summary>
    Private PrevGain(10) As Double
    ''' <summary>
    ''' Active filter slots in processing order: peaking bands in ascending frequency, then 10 (low
    ''' cut), then 11 (high cut).
    ''' </summary>
    Private ValidBands(11) As Integer
    ''' <summary>
    ''' Index of the last used entry in ValidBands, not a count; -1 means no filter runs and the
    ''' block only gets the gain.
    ''' </summary>
    Private TotalValidBands As Integer

    ''' <summary>
    ''' Linear factor from the Gain parameter, e.g. 6 dB gives roughly 2.
    ''' </summary>
    Private GainFactor As Double

    ''' <summary>
    ''' Per-slot intermediate values from the coefficient calculation; A is the peaking amplitude
    ''' 10^(dB/40), c and s are cos and sin of the normalized angular frequency.
    ''' </summary>
    Private A(11) As Double
    Private c(11) As Double
    Private s(11) As Double
    Private alpha(11) As Double

    ''' <summary>
    ''' Biquad coefficients per slot, stored already divided by a0 so processing runs y = b0·x +
    ''' b1·x1 + b2·x2 − a1·y1 − a2·y2 without a division.
    ''' </summary>
    Private b0(11) As Double
    Private b1(11) As Double
    Private b2(11) As Double
    Private a0(11) As Double
    Private a1(11) As Double
    Private a2(11) As Double

    ' Data memory
    Private Lxmem1(11) As Double
    ''' <summary>
    ''' Left channel history per slot: xmem1/xmem2 are the previous two inputs and ymem1/ymem2 the
    ''' previous two outputs.
    ''' </summary>
    Private Lxmem2(11) As Double
    Private Lymem1(11) As Double
    Private Lymem2(11) As Double

    ''' <summary>
    ''' Right channel history per slot, with the same layout as the left arrays; untouched while
    ''' MonoMode is on.
    ''' </summary>
    Private Rxmem1(11) As Double
    Private Rxmem2(11) As Double
    Private Rymem1(11) As Double
    Private Rymem2(11) As Double


    ''' <summary>
    ''' Called to initialise new plugin object
    ''' </summary>
    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        ' The instance field initializers, including ParamNames, run after this call, so
        ' ParamNames.Count is valid below.
        MyBase.New(SampleRate, MidiClock)
        Me.EffectType = VST_FX_Type.EQ
        ' Stored before UpdateParamsToEffectFormat at the end, because every coefficient depends
        ' on the sample rate.
        wSampleRate = SampleRate
        InternalEffect = True
        Me.MidiClock = MidiClock
        ObjectID = AE.IDCounter
        Info = New VST_INFO_Class
        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False
        Info.CanReplacingProcess = True
        Info.dllPath = "gf:graphic eq"
        Info.effectName = "Graphic EQ"
        Info.effectVersion = 1
        Info.effectWrittenForVstVersion = 2400
        Info.HasEditor = True
        Info.editorWidth = 310
        Info.editorHeight = 80
        Info.HasTail = True
        Info.isInstrument = False
        Info.numInputs = 2
        Info.numOutputs = 2
        ' ParamNames has 15 entries, so the host sees 15 parameters, indexed as in the table
        ' above.
        Info.numParams = ParamNames.Count
        Info.numPrograms = 0
        Info.productName = "G.F. Graphic EQ"
        Info.vendorName = "G.F. Software"
        Info.usesProgramChunks = False
        DisplayName = Info.effectName

        ' Defaults are stored normalized through NormalizeValue with the same MinValues/MaxValues
        ' bounds that Program_GetDeNormalizedParamValue uses to read them back: both cuts off, a
        ' 60 Hz low cut, 0 dB bands, an 8 kHz high cut and 0 dB gain.
        ParamValues(0) = 0
        ParamValues(1) = NormalizeValue(60.0, MinValues(1), MaxValues(1))
        For K As Integer = 2 To 11
            ParamValues(K) = NormalizeValue(0, MinValues(K), MaxValues(K))
        Next
        ParamValues(Params_HiCut_Enabled) = 0
        ParamValues(Params_HiCut_Frequency) = NormalizeValue(8.0, MinValues(Params_HiCut_Frequency), MaxValues(Params_HiCut_Frequency))
        ParamValues(Params_Gain) = NormalizeValue(0.0, MinValues(Params_Gain), MaxValues(Params_Gain))
        ' Builds the coefficients and active list for the defaults; with all gains at 0 dB and
        ' both cuts off, no filter slot is active.
        UpdateParamsToEffectFormat()
    End Sub

    ''' <summary>
    ''' Typed reference to the editor, kept alongside wEditorForm so that Free can close it.
    ''' </summary>
    Dim frmGraphicEqOBJ As frmGraphicEq
    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As Form)
        If DisplayName = "" Then
        End If
        ' Set only when the form is built on this call, so controls are refreshed once after
        ' creation rather than on every show.
        Dim newEditorCreated As Boolean = False
        If wEditorForm Is Nothing Then
            frmGraphicEqOBJ = New frmGraphicEq
            wEditorForm = frmGraphicEqOBJ
            wEditorForm.VST = Me

            frmGraphicEqOBJ.VSTGraphicEq = Me

            wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False
            ' Info.HasEditor is set True in the constructor, so the graphic EQ form is kept;
            ' otherwise a generic holder form replaces it and builds its own GUI.
            If Me.Info.HasEditor = True Then
            Else
                wEditorForm = New frmVSTHolder
                wEditorForm.VST = Me

                wEditorForm.CreateGUI(Me)
            End If
            If Not OwnerForm Is Nothing Then
                ' Centres the editor over the owner, e.g. owner Left 100 and Width 800 with a
                ' 310-wide editor gives Left = 100 + 400 − 155 = 345.
                wEditorForm.Left = CInt(OwnerForm.Left + OwnerForm.Width / 2 - (wEditorForm.Width / 2))
                wEditorForm.Top = CInt(OwnerForm.Top + OwnerForm.Height / 2 - (wEditorForm.Height / 2))
            End If

            wEditorForm.Text = Me.DisplayName
            If Bypass = True Then wEditorForm.btnBypass.Checked = True
            newEditorCreated = True
        End If
        ' A form that already exists and is visible is only brought to the front, not shown again.
        If wEditorForm.Visible = False Then
            If Owner Is Nothing = False Then
                wEditorForm.Show(Owner)
            Else
                wEditorForm.Show()
            End If
        End If
        wEditorForm.BringToFront()
        If newEditorCreated = True Then UpdateControls()
    End Sub

    ''' <summary>
    ''' Lower bounds per parameter index, parallel to ParamNames; HiCutFreq runs from 1 to 18 kHz.
    ''' </summary>
    Public Shared MinValues() As Single = {0, 40, _
                                          -12, -12, -12, -12, -12, -12, -12, -12, -12, -12, _
                                          0, 1, -12}

    ''' <summary>
    ''' Upper bounds per parameter index; NormalizeValue and DeNormalizeValue map between these and
    ''' the stored values.
    ''' </summary>
    Public Shared MaxValues() As Single = {1, 1000, _
                                          12, 12, 12, 12, 12, 12, 12, 12, 12, 12, _
                                          1, 18, 12}


    Private ReadOnly ParamNames() As String = {"LowCut Enabled", "LowCutFreq", _
                                               "Freq1 Gain", "Freq2 Gain", "Freq3 Gain", "Freq4 Gain", "Freq5 Gain", _
                                           "Freq6 Gain", "Freq7 Gain", "Freq8 Gain", "Freq9 Gain", "Freq10 Gain", _
                                           "HiCut Enabled", "HiCutFreq", "Gain"}
    Private ReadOnly ParamLabels() As String = {"", "Hz", _
                                                "dB", "dB", "dB", "dB", "dB", "dB", "dB", "dB", "dB", "dB", _
                                            "", "Hz", "dB"}
    ''' <summary>
    ''' Declared with upper bound ParamNames.Count, so it holds 16 slots for the 15 parameters.
    ''' </summary>
    Private ParamValues(ParamNames.Count) As Single

    Private ReadOnly ProgramNames() As String = {"Default"}

    Rem ____________________________________________________________
    Rem _______ Call Backs - Child receives event from Parent ______
    Rem ________________________________________|


    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        ' Index is ignored; every change re-runs the whole update, but peaking bands whose gain is
        ' unchanged keep their coefficients and history.
        UpdateParamsToEffectFormat()
    End Sub

    Private Sub UpdateParamsToEffectFormat()
        ' Holds SyncLockOBJ while coefficients, history and ValidBands are rewritten.
        SyncLock SyncLockOBJ
            Me.GainFactor = dB_Functions.Get_Factor_from_dB(Program_GetDeNormalizedParamValue(Params_Gain))

            Array.Clear(ValidBands, 0, 10)
            Dim CurrentValidBand As Integer = 0

            ' Set values for parametric EQ sections
            For Band As Integer = 0 To (Freqs.GetUpperBound(0))
                ' A band at exactly 0 dB is left out of the active list: with A = 1 its filter
                ' would pass the signal unchanged, so skipping it saves work.
                If Program_GetDeNormalizedParamValue(Band + 2) <> 0.0 Then
                    ValidBands(CurrentValidBand) = Band
                    CurrentValidBand += 1
                End If
                ' Coefficients are rebuilt only on a gain change; a band set back to 0 dB is still
                ' recomputed here (to unity) even though it is not listed as active.
                If PrevGain(Band) <> Program_GetDeNormalizedParamValue(Band + 2) Then
                    Dim Freq As Double = Freqs(Band)
                    Dim Q As Double = 1
                    Dim GainInDB As Double = Program_GetDeNormalizedParamValue(Band + 2)
                    PrevGain(Band) = GainInDB
                    ' Amplitude from dB over 40; e.g. +6 dB gives A ≈ 1.413, which the numerator
                    ' scales up and the denominator scales down.
                    Me.A(Band) = 10 ^ (GainInDB / 40)
                    ' Normalized angular frequency; e.g. 1000 Hz at 44100 Hz gives w0 ≈ 0.1425
                    ' rad.
                    Dim w0 As Double = 2 * Math.PI * Freq / wSampleRate
                    Me.c(Band) = Math.Cos(w0)
                    Me.s(Band) = Math.Sin(w0)
                    ' Q is used here as the bandwidth in octaves, so each band is one octave wide:
                    ' alpha = sin(w0)·sinh(ln2/2 · 1 · w0/sin(w0)).
                    Me.alpha(Band) = s(Band) * Math.Sinh(Math.Log(2) / 2 * Q * w0 / s(Band))   ' {style B, BWq from Q}

                    Me.b0(Band) = 1 + Me.alpha(Band) * A(Band)
                    Me.b1(Band) = -2 * c(Band)
                    Me.b2(Band) = 1 - Me.alpha(Band) * A(Band)
                    Me.a0(Band) = 1 + Me.alpha(Band) / A(Band)
                    Me.a1(Band) = -2 * c(Band)
                    Me.a2(Band) = 1 - Me.alpha(Band) / A(Band)

                    ' Normalizes by a0 so processing never divides; a0 keeps its original value.
                    b0(Band) /= a0(Band)
                    b1(Band) /= a0(Band)
                    b2(Band) /= a0(Band)
                    a1(Band) /= a0(Band)
                    a2(Band) /= a0(Band)
                    ' The history of this band is cleared whenever its coefficients change, so the
                    ' next block starts this filter from silence instead of feeding old outputs
                    ' through new coefficients.
                    Lxmem1(Band) = 0.0
                    Lxmem2(Band) = 0.0
                    Lymem1(Band) = 0.0
                    Lymem2(Band) = 0.0

                    Rxmem1(Band) = 0.0
                    Rxmem2(Band) = 0.0
                    Rymem1(Band) = 0.0
                    Rymem2(Band) = 0.0
                End If
            Next

            ' Set values for LoShelf section
            If ParamValues(0) > 0.5 Then
                Const Band As Integer = 10
                ' LowCutFreq in Hz, from 40 to 1000.
                Dim CutOffFreq As Double = Program_GetDeNormalizedParamValue(1)
                Dim Q As Double = 1
                Dim w0 As Double = 2 * Math.PI * CutOffFreq / wSampleRate
                Me.c(Band) = Math.Cos(w0)
                Me.s(Band) = Math.Sin(w0)
                Me.alpha(Band) = Math.Sin(w0) / (2 * Q)
                ' Second-order high-pass with Q = 1: signal below CutOffFreq is attenuated.
                Me.b0(Band) = (1 + Me.c(Band)) / 2
                Me.b1(Band) = -(1 + Me.c(Band))
                Me.b2(Band) = (1 + Me.c(Band)) / 2
                Me.a0(Band) = 1 + Me.alpha(Band)
                Me.a1(Band) = -2 * Me.c(Band)
                Me.a2(Band) = 1 - Me.alpha(Band)


                b0(Band) /= a0(Band)
                b1(Band) /= a0(Band)
                b2(Band) /= a0(Band)
                a1(Band) /= a0(Band)
                a2(Band) /= a0(Band)
                ' The cut stages are recomputed and their history cleared on every parameter
                ' update while enabled, including changes that only touch a peaking band.
                Lxmem1(Band) = 0.0
                Lxmem2(Band) = 0.0
                Lymem1(Band) = 0.0
                Lymem2(Band) = 0.0

                Rxmem1(Band) = 0.0
                Rxmem2(Band) = 0.0
                Rymem1(Band) = 0.0
                Rymem2(Band) = 0.0
                ValidBands(CurrentValidBand) = Band
                CurrentValidBand += 1
            End If

            ' Set coeffs for HiShelf section
            If ParamValues(Params_HiCut_Enabled) > 0.5 Then
                Const Band As Integer = 11
                ' Converts kHz to Hz, e.g. 8 → 8000 Hz, giving w0 ≈ 1.14 rad at 44100 Hz.
                Dim CutOffFreq As Double = Program_GetDeNormalizedParamValue(Params_HiCut_Frequency) * 1000
                Dim Q As Double = 1
                Dim w0 As Double = 2 * Math.PI * CutOffFreq / wSampleRate
                Me.c(Band) = Math.Cos(w0)
                Me.s(Band) = Math.Sin(w0)
                Me.alpha(Band) = Math.Sin(w0) / (2 * Q)

                ' Second-order low-pass with Q = 1: signal above CutOffFreq is attenuated.
                Me.b0(Band) = (1 - Me.c(Band)) / 2
                Me.b1(Band) = 1 - Me.c(Band)
                Me.b2(Band) = (1 - Me.c(Band)) / 2
                Me.a0(Band) = 1 + Me.alpha(Band)
                Me.a1(Band) = -2 * Me.c(Band)
                Me.a2(Band) = 1 - Me.alpha(Band)

                b0(Band) /= a0(Band)
                b1(Band) /= a0(Band)
                b2(Band) /= a0(Band)
                a1(Band) /= a0(Band)
                a2(Band) /= a0(Band)
                Lxmem1(Band) = 0.0
                Lxmem2(Band) = 0.0
                Lymem1(Band) = 0.0
                Lymem2(Band) = 0.0

                Rxmem1(Band) = 0.0
                Rxmem2(Band) = 0.0
                Rymem1(Band) = 0.0
                Rymem2(Band) = 0.0
                ValidBands(CurrentValidBand) = Band
                CurrentValidBand += 1
            End If
            ' Stores the last used index; with nothing active CurrentValidBand stays 0 and this
            ' becomes -1.
            Me.TotalValidBands = CurrentValidBand - 1
        End SyncLock
    End Sub

#End Region

#Region " HOST Level - Effect Class / References to other classes "

    ''' <summary>
    ''' Request data from plugin!
    ''' </summary>
    ''' <param name="SampleNumber">Starting sample for data</param>
    ''' <param name="RequestedSamples">Total samples needed</param>
    ''' <returns>Returns Valid if data is to follow, None if no data attempt was done, or False if samples data request failed.</returns>
    ''' <remarks>If the Output buffer internal routine adds zero's then Valid should be
    ''' returned.</remarks>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        ' In pull mode the upstream object fills InputObj.Buffer first; if it fails, nothing is
        ' processed and False is returned.
        If workMode = workMode_Enum.RequestData Then
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then
                Return RequestDataResult.False
            End If
        End If
        If wByPass = True Then
            ' Buffers are planar: the left channel occupies the first RequestedSamples values and
            ' the right channel the next, so RequestedSamples × TotalChannels values are copied.
            Array.Copy(InputObj.Buffer, Buffer, (RequestedSamples * TotalChannels))
            Return RequestDataResult.Valid
        End If
        If Me.GainFactor <> 0.0 Then
            ' Last index across all channels, e.g. 512 samples × 2 channels gives 1023.
            Dim LimitSamples As Integer = (RequestedSamples * TotalChannels) - 1
            With InputObj
                For I As Integer = 0 To LimitSamples
                    Buffer(I) = CSng((.Buffer(I) * Me.GainFactor))
                Next
            End With
        Else
            Array.Copy(InputObj.Buffer, Buffer, (RequestedSamples * TotalChannels))
        End If

        ' Filters run one after another over the whole block in place, each reading the previous
        ' stage's output; order follows ValidBands.
        If TotalValidBands >= 0 Then
            Dim LoopSamples As Integer = RequestedSamples - 1
            Dim bn As Integer
            For J As Integer = 0 To Me.TotalValidBands
                bn = ValidBands(J)
                Dim mA As Double = A(bn)
                Dim mc As Double = c(bn)
                Dim ms As Double = s(bn)
                Dim malpha As Double = alpha(bn)

                Dim mb0 As Double = b0(bn)
                Dim mb1 As Double = b1(bn)
                Dim mb2 As Double = b2(bn)
                Dim ma0 As Double = a0(bn)
                Dim ma1 As Double = a1(bn)
                Dim ma2 As Double = a2(bn)

                ' History is loaded into locals for the loop and written back afterwards, so each
                ' filter continues smoothly across successive blocks.
                Dim W1 As Double = Lxmem1(bn)
                Dim W2 As Double = Lxmem2(bn)
                Dim Y1 As Double = Lymem1(bn)
                Dim Y2 As Double = Lymem2(bn)

                Dim W1B As Double = Rxmem1(bn)
                Dim W2B As Double = Rxmem2(bn)
                Dim Y1B As Double = Rymem1(bn)
                Dim Y2B As Double = Rymem2(bn)

                If Not MonoMode Then
                    For I As Integer = 0 To LoopSamples
                        Dim xn As Double = Buffer(I)
                        ' Direct form I: the current input plus the two previous inputs and two
                        ' previous outputs, using coefficients already divided by a0.
                        Dim yn As Double = mb0 * xn + mb1 * W1 + mb2 * W2 - ma1 * Y1 - ma2 * Y2
                        W2 = W1
                        W1 = xn
                        Y2 = Y1
                        Y1 = yn

                        ' The right channel sample sits RequestedSamples further on, with its own
                        ' history but the same coefficients.
                        Dim xnB As Double = Buffer(I + RequestedSamples)
                        Dim ynB As Double = mb0 * xnB + mb1 * W1B + mb2 * W2B - ma1 * Y1B - ma2 * Y2B
                        W2B = W1B
                        W1B = xnB
                        Y2B = Y1B
                        Y1B = ynB

                        Buffer(I) = CSng(yn)
                        Buffer(I + RequestedSamples) = CSng(ynB)
                    Next I
                Else
                    ' In mono only the first RequestedSamples values are filtered; the right
                    ' history is written back unchanged.
                    For I As Integer = 0 To LoopSamples
                        Dim xn As Double = Buffer(I)
                        Dim yn As Double = mb0 * xn + mb1 * W1 + mb2 * W2 - ma1 * Y1 - ma2 * Y2
                        W2 = W1
                        W1 = xn
                        Y2 = Y1
                        Y1 = yn

                        Buffer(I) = CSng(yn)
                    Next I
                End If

                Lxmem1(bn) = W1
                Lxmem2(bn) = W2
                Lymem1(bn) = Y1
                Lymem2(bn) = Y2

                Rxmem1(bn) = W1B
                Rxmem2(bn) = W2B
                Rymem1(bn) = Y1B
                Rymem2(bn) = Y2B
            Next
            Return RequestDataResult.Valid
        Else
            ' With no active filters the gain-scaled copy is the output.
            Return RequestDataResult.Valid
        End If
    End Function


    ''' <summary>
    ''' The effect is built in, so there is nothing to load.
    ''' </summary>
    Public Overrides Function LoadVST(ByVal dllPath As String) As Boolean
        Return True
    End Function


    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        ' PrevGain is cleared only on a rate change, since peaking coefficients depend on the rate
        ' but are otherwise rebuilt only when a gain changes.
        If wSampleRate <> EngineSampleRate Then Array.Clear(PrevGain, 0, PrevGain.Length)
        wSampleRate = EngineSampleRate
        ' One block per output channel, at least two; ReDim with this upper bound gives one extra
        ' slot, e.g. 512 × 2 → 1025 values.
        Dim OutputBufferSize As Integer = (BufferSize_Samples * Info.numOutputs)
        If Me.Info.numOutputs < 2 Then OutputBufferSize = BufferSize_Samples * 2
        ReDim Buffer(OutputBufferSize)

        ' The input chain is initialised only in pull mode and only when asked to; a failure sets
        ' ErrorString and returns before the coefficients are updated.
        If (workMode = workMode_Enum.RequestData _
         AndAlso (InitNextChildObj = True _
         Or InitializeInputs = True)) _
         AndAlso InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
            ErrorString = "Error starting InputObj"
            Return False
        End If
        ' Run after the new sample rate is stored. The gain and the cuts are recomputed for the
        ' new rate; PrevGain is cleared when the rate changes, so active peaking bands are rebuilt.
        UpdateParamsToEffectFormat()
        Return True
    End Function


    Public Overrides Function Start() As Boolean
        ' Data memory
        For k As Integer = 0 To Lxmem1.GetUpperBound(0)
            Lxmem1(k) = 0.0
            Lxmem2(k) = 0.0
            Lymem1(k) = 0.0
            Lymem2(k) = 0.0

            Rxmem1(k) = 0.0
            Rxmem2(k) = 0.0
            Rymem1(k) = 0.0
            Rymem2(k) = 0.0
        Next
        running = True
        Return True
    End Function

    Private running As Boolean
    Public Overrides Function [Stop]() As Boolean
        ' Filter history is kept on Stop; only Start clears it.
        running = False
        Return True
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' A temporary release keeps the editor open; only a full release closes it and drops the
        ' reference.
        If TemporaryRelease = False AndAlso frmGraphicEqOBJ Is Nothing = False Then
            frmGraphicEqOBJ.Close()
            frmGraphicEqOBJ = Nothing
        End If
        Return True
    End Function

    ''' <summary>
    ''' Raised to update the editor controls
    ''' </summary>  
    Public Event evUpdateControls()


    ' Programs & Parameters

    Public MonoMode As Boolean = False

    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Info.numPrograms
        End Get
    End Property

    Private CurProgramIndex As Integer = 0
    ''' <summary>
    ''' Only the index is stored; ParamValues are not changed, so switching programs leaves the
    ''' sound as it is.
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
    ''' Returns the stored normalized value; use Program_GetDeNormalizedParamValue for dB, Hz or
    ''' kHz.
    ''' </summary>
    Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Int32) As Single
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
    ''' Stores the value, rebuilds the coefficients and then tells the editor; no range check is
    ''' made on Index or Param.
    ''' </summary>
    Public Overrides Sub Program_SetParameter(ByVal Index As Int32, ByVal Param As Double)
        ParamValues(Index) = CSng(Param)
        ParamChanged(Index, CSng(Param))
        UpdateControls()
    End Sub


    Public Overrides ReadOnly Property Program_GetParamName(ByVal Index As Int32) As String
        Get
            Return ParamNames(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetParamLabel(ByVal Index As Int32) As String
        Get
            Return ParamLabels(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetParamDisplay(ByVal Index As Int32) As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Function Program_BeginSetProgram() As Boolean
        Return True
    End Function

    Public Overrides Sub Program_EndSetProgram()
        UpdateControls()
    End Sub

    Private Sub UpdateControls()
        ' The editor is refreshed only through evUpdateControls, which is raised only for effects
        ' with an editor.
        If Me.Info.HasEditor = False Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub


    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Int32, ByVal Param As Double)
        ' Takes a value in display units and normalizes it with that index's bounds, e.g.
        ' Program_SetDeNormalizedParameter(4, 6) sets "Freq3 Gain" to +6 dB.
        Program_SetParameter(Index, NormalizeValue(CSng(Param), MinValues(Index), MaxValues(Index)))
    End Sub

    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Int32) As Single
        Get
            ' Inverse of the normalization above; every coefficient calculation reads parameters
            ' through this property.
            Return DeNormalizeValue(Me.Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property


#End Region

End Class
End Namespace
