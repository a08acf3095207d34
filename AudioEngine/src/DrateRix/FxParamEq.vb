' Implements a stereo peaking equalizer as a biquad filter that runs inside the engine's effect
' chain. Frequency, Q and gain are kept in ParamValues in normalized form. Every write through
' Program_SetParameter recomputes the coefficients under SyncLockOBJ and raises evUpdateControls,
' so the editor form can mirror the new values. RequestData_Internal can pull a block from
' InputObj, then filters the left and right halves of the planar buffer with shared coefficients
' but separate history. Init must run before processing because it sizes Buffer and recomputes
' coefficients for the engine's sample rate, and Start clears the filter history.
Imports AudioEngine.FxUtil.Functions

Namespace DrateRix
Public Class FxParamEq
    Inherits VSTFx

    Private Const Initial_Freq As Double = 1000
    Private Const Initial_Q As Double = 1
    Private Const Initial_Gain As Double = 3

    ''' <summary>
    ''' Plain-unit copies of the three parameters, refreshed from ParamValues on each coefficient
    ''' update; writing them directly does not change the filter, and the next update overwrites
    ''' them.
    ''' </summary>
    Public Gain As Double, Freq As Double, Q As Double
    ''' <summary>
    ''' Intermediate terms of the coefficient calculation: A is the square root of the linear peak
    ''' gain, w0 is the centre frequency in radians per sample, and c and s are its cosine and sine.
    ''' </summary>
    Private A As Double, w0 As Double, c As Double, s As Double
    Private Alpha As Double
    ''' <summary>
    ''' Feedforward (b) and feedback (a) coefficients; after normalization a0 keeps the raw divisor
    ''' and is not read during processing.
    ''' </summary>
    Private b0 As Double, b1 As Double, b2 As Double
    Private a0 As Double, a1 As Double, a2 As Double

    Private Lxmem1 As Double, Lxmem2 As Double
    Private Lymem1 As Double, Lymem2 As Double
    Private Rxmem1 As Double, Rxmem2 As Double
    Private Rymem1 As Double, Rymem2 As Double

    Private ParamNames() As String = {"Frequency", "Q", "Gain"}
    Private ParamLabels() As String = {"Hz", "", "dB"}
    ''' <summary>
    ''' Normalized parameter values indexed like ParamNames, each normalized against the MinValues
    ''' and MaxValues entries at the same index.
    ''' </summary>
    Private ParamValues(ParamNames.Count) As Single
    Private ProgramNames() As String = {"Default"}

    ''' <summary>
    ''' Per-parameter bounds in plain units (Hz, Q, dB), shared so the editor form ranges its knobs
    ''' with the same limits used for normalizing here.
    ''' </summary>
    Public Shared MinValues() As Single = {30, 0.3, -12}
    Public Shared MaxValues() As Single = {16000, 3, 12}

    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)

        EffectType = VST_FX_Type.EQ
        ' Must be set before the coefficient update at the end of the constructor, because w0
        ' divides by it.
        wSampleRate = SampleRate
        InternalEffect = True

        Me.MidiClock = MidiClock

        ObjectID = AE.IDCounter

        Info = New VST_INFO_Class
        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False
        Info.CanReplacingProcess = True
        Info.dllPath = "gf:Parametric EQ"
        Info.effectName = "Parametric EQ"
        Info.effectVersion = 1
        Info.effectWrittenForVstVersion = 2400
        Info.HasEditor = True
        Info.editorWidth = 310
        Info.editorHeight = 80
        Info.HasTail = True
        Info.isInstrument = False
        Info.numInputs = 2
        Info.numOutputs = 2
        Info.numParams = 3
        Info.numPrograms = 0
        Info.productName = "Northwind Parametric EQ"
        Info.vendorName = "Northwind Audio"
        Info.usesProgramChunks = False

        DisplayName = Info.effectName

        ' Initial values are stored normalized, so reading them back through
        ' Program_GetDeNormalizedParamValue yields the plain constants.
        ParamValues(0) = NormalizeValue(Initial_Freq, MinValues(0), MaxValues(0))
        ParamValues(1) = NormalizeValue(Initial_Q, MinValues(1), MaxValues(1))
        ParamValues(2) = NormalizeValue(Initial_Gain, MinValues(2), MaxValues(2))

        UpdateParamsToEffectFormat()
    End Sub

    Private frmParamEqOBJ As frmParamEq
    ''' <summary>
    ''' Creates the editor form on the first call and reuses it afterwards, centres it over
    ''' OwnerForm, shows it modeless and brings it to the front.
    ''' </summary>
    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        Dim NewEditorCreated As Boolean

        If DisplayName = "" Then

        End If

        NewEditorCreated = False
        If wEditorForm Is Nothing Then
            frmParamEqOBJ = New frmParamEq

            wEditorForm = frmParamEqOBJ
            wEditorForm.VST = Me

            frmParamEqOBJ.VSTParamEq = Me
            wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False

            ' Info.HasEditor is set True in the constructor, so the frmParamEq instance is kept;
            ' the generic frmVSTHolder path applies only when it is False.
            If Info.HasEditor = True Then
            Else
                wEditorForm = New frmVSTHolder
                wEditorForm.VST = Me
                wEditorForm.CreateGUI(Me)
            End If

            If OwnerForm IsNot Nothing Then
                ' Centres the editor on the owner: for an owner at Left 100 with Width 800 and an
                ' editor 310 wide, Left becomes 100 + 400 - 155 = 345.
                wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (wEditorForm.Width / 2)
                wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (wEditorForm.Height / 2)
            End If

            wEditorForm.Text = DisplayName

            If Bypass = True Then
                wEditorForm.btnBypass.Checked = True
            End If

            NewEditorCreated = True
        End If

        If wEditorForm.Visible = False Then
            If Owner IsNot Nothing Then
                wEditorForm.Show(Owner)
            Else
                wEditorForm.Show()
            End If
        End If

        wEditorForm.BringToFront()

        ' Runs after Show because the form's Load handler sets its Loaded flag, and the update
        ' handler ignores events until then; only a newly created editor needs this initial push.
        If NewEditorCreated = True Then
            UpdateControls()
        End If
    End Sub

    ''' <summary>
    ''' Recomputes every coefficient regardless of which parameter changed, since b0, b2, a0 and a2
    ''' each combine all three parameters.
    ''' </summary>
    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        UpdateParamsToEffectFormat()
    End Sub

    Private Sub UpdateParamsToEffectFormat()
        ' Locked so the new coefficient set and the cleared history are written as one step
        ' relative to other code holding SyncLockOBJ.
        SyncLock SyncLockOBJ
            Freq = [Program_GetDeNormalizedParamValue](0)
            Q = [Program_GetDeNormalizedParamValue](1)
            Gain = [Program_GetDeNormalizedParamValue](2)

            ' Worked example at the defaults and 44100 Hz: Gain 3 gives A = 10^0.075 ≈ 1.189 and
            ' Freq 1000 gives w0 ≈ 0.1425. The response at w0 equals A squared, so the peak
            ' reaches Gain in dB; Gain 0 gives A = 1, which makes b and a identical and the filter
            ' transparent.
            A = 10 ^ (Gain / 40)
            w0 = 2 * Math.PI * Freq / wSampleRate
            c = Math.Cos(w0)
            s = Math.Sin(w0)
            ' Alpha sets the width of the boost or cut around w0 and grows with Q through the sinh
            ' term; s must be non-zero, which holds while Freq stays below half the sample rate.
            Alpha = s * Math.Sinh(Math.Log(2) / 2 * Q * w0 / s)
            b0 = 1 + Alpha * A
            b1 = -2 * c
            b2 = 1 - Alpha * A
            a0 = 1 + Alpha / A
            a1 = -2 * c
            a2 = 1 - Alpha / A

            ' Dividing by a0 lets the processing loop use the difference equation with an implied
            ' leading output coefficient of 1.
            b0 /= a0
            b1 /= a0
            b2 /= a0
            a1 /= a0
            a2 /= a0

            ' Every coefficient update also zeroes the history, so each parameter change restarts
            ' both channels from silence.
            Lxmem1 = 0
            Lxmem2 = 0
            Lymem1 = 0
            Lymem2 = 0

            Rxmem1 = 0
            Rxmem2 = 0
            Rymem1 = 0
            Rymem2 = 0
        End SyncLock
    End Sub

    ''' <summary>
    ''' Fills Buffer with RequestedSamples frames in planar layout, with left samples at 0..N-1 and
    ''' right samples at N..2N-1, read from InputObj.Buffer in the same layout.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, _
    ByVal RequestedSamples As Integer) As AudioEngine.DataFlow_ParentClass.RequestDataResult
        Dim Result As DataFlow_ParentClass.RequestDataResult
        Dim LoopEnd As Integer
        Dim i As Integer
        Dim x As Double, y As Double

        ' This object pulls its own input only in RequestData mode; otherwise InputObj.Buffer is
        ' expected to hold the block already. A failed pull returns False and leaves Buffer
        ' untouched.
        If workMode = workMode_Enum.RequestData Then
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> DataFlow_ParentClass.RequestDataResult.Valid Then _
                Return DataFlow_ParentClass.RequestDataResult.False
        End If

        ' Bypass copies the block through unchanged and leaves the filter history as it was, so
        ' filtering resumes from that state when bypass is turned off.
        If wByPass = True Then
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
            Return DataFlow_ParentClass.RequestDataResult.Valid
        End If

        LoopEnd = RequestedSamples - 1

        With InputObj
            For i = 0 To LoopEnd
                'Process Left chan
                y = (b0 * .Buffer(i)) + _
                    (b1 * Lxmem1) + _
                    (b2 * Lxmem2) - _
                    (a1 * Lymem1) - _
                    (a2 * Lymem2)
                Lxmem2 = Lxmem1
                Lxmem1 = .Buffer(i)
                Lymem2 = Lymem1
                Lymem1 = y
                ' The left result is held in x because y is reused for the right channel before
                ' both are written.
                x = y

                'Process Right chan
                y = (b0 * .Buffer(i + RequestedSamples)) + _
                    (b1 * Rxmem1) + _
                    (b2 * Rxmem2) - _
                    (a1 * Rymem1) - _
                    (a2 * Rymem2)
                Rxmem2 = Rxmem1
                Rxmem1 = .Buffer(i + RequestedSamples)
                Rymem2 = Rymem1
                Rymem1 = y

                Buffer(i) = x
                Buffer(i + RequestedSamples) = y
            Next i
        End With

        Return Result
    End Function

    Public Overrides Function LoadVST(ByVal dllPath As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Sizes Buffer for the block, initialises the input chain if asked, and recomputes
    ''' coefficients for the engine's sample rate, which may differ from the one given to the
    ''' constructor.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, _
    ByVal BufferSize_Samples As Integer, _
    ByVal EngineSampleRate As Integer, _
    ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate

        Dim LenBuffer As Integer

        ' At least two channels are allocated since processing writes both halves; with 512
        ' samples and 2 outputs the upper bound is 1024, and ReDim gives 1025 elements.
        LenBuffer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then LenBuffer = BufferSize_Samples * 2

        ReDim Buffer(LenBuffer)

        If workMode = workMode_Enum.RequestData Then
            ' The input is initialised only when the caller asks for the whole chain or
            ' InitializeInputs is set; a failure stores ErrorString and returns before the
            ' coefficient update.
            If InitNextChildObj = True Or InitializeInputs = True Then
                If Not InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
                    ErrorString = "Error starting InputObj"
                    Return False
                End If
            End If
        End If

        UpdateParamsToEffectFormat()

        Return True
    End Function

    ''' <summary>
    ''' Clears history so a new run does not start with samples left from a previous one; the
    ''' coefficients stay as Init computed them.
    ''' </summary>
    Public Overrides Function Start() As Boolean
        Lxmem1 = 0
        Lxmem2 = 0
        Lymem1 = 0
        Lymem2 = 0

        Rxmem1 = 0
        Rxmem2 = 0
        Rymem1 = 0
        Rymem2 = 0

        running = True
        Return True
    End Function

    Private running As Boolean
    Public Overrides Function [Stop]() As Boolean
        running = False
        Return True
    End Function

    ''' <summary>
    ''' Closes the editor only on a permanent release; a temporary release keeps it open.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If TemporaryRelease = False Then
            If frmParamEqOBJ IsNot Nothing Then
                frmParamEqOBJ.Close()
                frmParamEqOBJ = Nothing
            End If
        End If
        Return True
    End Function

    Public Event evUpdateControls()

#Region "Program/Parameters"
    Private CurProgramIndex As Integer = 0


    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Info.numPrograms
        End Get
    End Property

    Public Overrides Sub [Program_SetProgram](ByVal Index As Integer)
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
    ''' Param is stored as Single, then the coefficients are rebuilt and the editor is notified; the
    ''' editor's own knobs reach this method through Program_SetDeNormalizedParameter.
    ''' </summary>
    Public Overrides Sub [Program_SetParameter](ByVal Index As Integer, ByVal Param As Double)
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
        'Not required
        Return True
    End Function

    Public Overrides Sub Program_EndSetProgram()
        UpdateControls()
    End Sub

    ''' <summary>
    ''' Raises evUpdateControls, which frmParamEq handles by copying the plain values into its
    ''' knobs.
    ''' </summary>
    Private Sub UpdateControls()
        If Info.HasEditor = False Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub
#End Region

#Region "AudioEngine FX - Specific Parameter Functions"
    ''' <summary>
    ''' Accepts a plain-unit value (Hz, Q or dB) and normalizes it against that index's bounds
    ''' before the usual parameter write.
    ''' </summary>
    Public Sub [Program_SetDeNormalizedParameter](ByVal Index As Integer, ByVal Param As Double)
        [Program_SetParameter](Index, NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub

    ''' <summary>
    ''' Converts the stored normalized value back to plain units; the coefficient update and the
    ''' editor both read parameters through here.
    ''' </summary>
    Public ReadOnly Property [Program_GetDeNormalizedParamValue](ByVal Index As Integer) As Single
        Get
            Return DeNormalizeValue(Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property
#End Region
End Class
End Namespace
