' Implements an internal stereo distortion effect that scales the negative half of each sample,
' optionally squashes it with tanh, and then applies output gain. The three parameters are stored
' normalized 0 to 1 and mapped through the shared MinValues/MaxValues ranges. Every parameter
' write recomputes the cached processing factors under SyncLockOBJ and raises evUpdateControls so
' an open editor can refresh. Init must run before processing, because it sizes the output buffer
' and computes the factors. RequestData_Internal then pulls from InputObj when in RequestData mode
' and writes the shaped block into Buffer.
Imports AudioEngine.FxUtil

Namespace DrateRix
Public Class FxSaturation
    Inherits VSTFx


    ''' <summary>
    ''' Per-parameter ranges, indexed like ParamNames: Saturation 0..4, Harmonics 0..0.5, Gain
    ''' -12..12 dB. Normalized values are mapped through these, so Gain 0 dB is stored as (0 - -12)
    ''' / 24 = 0.5.
    ''' </summary>
    Public Shared MinValues() As Single = New Single() {0, 0, -12}
    Public Shared MaxValues() As Single = New Single() {4, 0.5, 12}

    Private frmSaturationOBJ As frmSaturation

#Region "Fields"
    ' Fields
    Private running As Boolean
    ''' <summary>
    ''' Cached factors read per sample by RequestData_Internal. Only UpdateParamsToEffectFormat
    ''' writes them, so they follow the parameter values only after it runs.
    ''' </summary>
    Private GainFactor As Double
    Private HalfWaveFactor As Double
    Private SaturationFactor As Double
    ''' <summary>
    ''' When True, only the first RequestedSamples elements (the left half) are shaped, and the
    ''' second half of Buffer is not written.
    ''' </summary>
    Public MonoMode As Boolean = False

#End Region

#Region "VST-style Program & Param methods"
    ' VST-style Program & Param methods
    Public Event evUpdateControls()

    Private CurProgramIndex As Integer = 0
    Private ParamNames As String() = {"Saturation", "Harmonics", "Gain"}
    Private ParamLabels As String() = {"%", "%", "dB"}
    ''' <summary>
    ''' Holds normalized 0..1 values. Entries never set stay 0, so Saturation and Harmonics start at
    ''' their minimums.
    ''' </summary>
    Private ParamValues() As Single = New Single(ParamNames.Count) {}
    Private ProgramNames() As String = {"Default"}

#End Region

#Region "Constructors"
    ' Constructors
    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)
        EffectType = VST_FX_Type.Distortion
        wSampleRate = SampleRate
        InternalEffect = True
        Me.MidiClock = MidiClock
        ObjectID = AE.IDCounter
        Me.Info = New VST_INFO_Class
        With Me.Info
            .CanDO_midiProgramNames = False
            .CanDO_receiveVstEvents = False
            .CanDO_receiveVstMidiEvent = False

            .CanReplacingProcess = True
            .dllPath = "gf:Saturation FX"
            .effectName = "Saturation FX"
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
            .productName = "Contoso Saturation FX"
            .vendorName = "Contoso Audio"
            .usesProgramChunks = False
        End With
        DisplayName = Me.Info.effectName
        ' Sets Gain to 0 dB through the denormalizing path, which stores 0.5 and computes all
        ' three factors. With Saturation and Harmonics still 0, the effect starts with no tanh and
        ' with negatives unscaled.
        Program_SetDeNormalizedParameter(2, 0)
    End Sub
#End Region

    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        Dim FirstTime As Boolean = False
        ' The editor form is built once and reused; later calls only show it and bring it to the
        ' front.
        If wEditorForm Is Nothing Then
            ' shows a form containing a VSTeditor
            frmSaturationOBJ = New frmSaturation
            wEditorForm = frmSaturationOBJ
            wEditorForm.VST = Me
            frmSaturationOBJ.VSTSaturation = Me

            wEditorForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False
            ' With HasEditor False, the custom form is replaced by a generic frmVSTHolder that
            ' builds its own GUI for this effect.
            If Info.HasEditor = True Then
            Else
                wEditorForm = New frmVSTHolder
                wEditorForm.VST = Me
                wEditorForm.CreateGUI(Me)
            End If

            'Update editor's position
            If Not OwnerForm Is Nothing Then
                ' Centers the editor over the owner form.
                wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (wEditorForm.Width / 2)
                wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (wEditorForm.Height / 2)
            End If

            wEditorForm.Text = DisplayName
            If Bypass = True Then
                ' Mirrors the current bypass state onto the new form's button.
                wEditorForm.btnBypass.Checked = True
            End If
            FirstTime = True
        End If

        If wEditorForm.Visible = False Then
            If Owner Is Nothing Then
                wEditorForm.Show()
            Else
                wEditorForm.Show(Owner)
            End If
        End If
        wEditorForm.BringToFront()
        ' Only a newly built form needs its controls filled from the current parameter values.
        If FirstTime = True Then
            UpdateControls()
        End If
    End Sub


    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        UpdateParamsToEffectFormat()
    End Sub

    Private Sub UpdateParamsToEffectFormat()
        SyncLock SyncLockOBJ
            ' Saturation 0..4 becomes a drive of 0..20; for example, normalized 0.5 gives 2 and
            ' then 10. Rounding to two decimals means tiny parameter moves can leave the factor
            ' unchanged.
            SaturationFactor = Math.Round(Program_GetDeNormalizedParamValue(0) * 5, 2)
            ' Harmonics 0..0.5 becomes a scale of 1..0.5 for negative samples, so at the maximum
            ' the negative half-wave is halved.
            HalfWaveFactor = Math.Round(1 - Program_GetDeNormalizedParamValue(1), 2)
            GainFactor = Math.Round(dB_Functions.Get_Factor_from_dB(Program_GetDeNormalizedParamValue(2)), 2)
        End SyncLock
    End Sub

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        'Get Input X

        If workMode = workMode_Enum.RequestData Then
            ' In RequestData mode the input chain is pulled first. Any non-Valid result is
            ' returned as False and Buffer is left as it was.
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> DataFlow_ParentClass.RequestDataResult.Valid Then
                Return DataFlow_ParentClass.RequestDataResult.False
            End If
        End If

        If wByPass = True Then
            ' Bypass copies RequestedSamples * TotalChannels input values straight through,
            ' skipping all shaping.
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
            Return RequestDataResult.Valid
        End If


        With InputObj

            Dim RSamplesMin1 As Integer = RequestedSamples - 1
            If MonoMode = False Then
                Dim I2 As Integer
                Dim X1d, X2d As Double

                For cont As Integer = 0 To RSamplesMin1

                    ' Buffer is channel-planar: left samples occupy 0..N-1 and right samples
                    ' N..2N-1, with N = RequestedSamples.
                    I2 = cont + RequestedSamples
                    X1d = .Buffer(cont)
                    X2d = .Buffer(I2)


                    ' Only negative samples are scaled, so a Harmonics value above 0 makes the
                    ' waveform asymmetric.
                    If X1d < 0 Then X1d *= HalfWaveFactor
                    If X2d < 0 Then X2d *= HalfWaveFactor


                    ' Tanh is applied only when the drive exceeds 1, that is, Saturation above
                    ' 0.2. For example, drive 10 maps input 0.5 to tanh(5) ≈ 0.9999, while at a
                    ' drive of 1 or less samples pass unshaped.
                    If SaturationFactor > 1 Then

                        X1d = Math.Tanh(X1d * SaturationFactor)
                        X2d = Math.Tanh(X2d * SaturationFactor)
                    End If

                    ' Gain is applied after shaping, so it scales the saturated signal rather than
                    ' driving the tanh harder.
                    Buffer(cont) = X1d * GainFactor
                    Buffer(I2) = X2d * GainFactor
                Next
            Else
                Dim X1d As Double
                For cont As Integer = 0 To RSamplesMin1
                    X1d = .Buffer(cont)

                    If X1d < 0 Then X1d *= HalfWaveFactor

                    If SaturationFactor > 1 Then
                        X1d = Math.Tanh(X1d * SaturationFactor)
                    End If

                    Buffer(cont) = X1d * GainFactor
                Next

            End If

        End With
        Return DataFlow_ParentClass.RequestDataResult.Valid
    End Function

    Public Overrides Function LoadVST(ByVal dllPath As String) As Boolean

        Return True
    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate
        ' Allocates room for at least two planar channels even if numOutputs is smaller, because
        ' the stereo path addresses the right half.
        Dim BufferSize As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then BufferSize = BufferSize_Samples * 2
        ReDim Buffer(BufferSize)

        ' Inputs are initialized only in RequestData mode, and only when this call should cascade
        ' or InitializeInputs asks for it. A failing input sets ErrorString and aborts Init.
        If (workMode = workMode_Enum.RequestData) AndAlso (InitNextChildObj Or InitializeInputs) Then
            If InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                ErrorString = "Error starting InputObj"
                Return False
            End If
        End If

        ' Factors are recomputed here so processing starts with the current parameter values.
        UpdateParamsToEffectFormat()
        Return True
    End Function


    Public Overrides Function Start() As Boolean
        running = True
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        running = False
        Return True
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If TemporaryRelease = False Then
            ' Only a permanent release closes and drops the editor; a temporary release keeps it.
            If frmSaturationOBJ IsNot Nothing Then
                frmSaturationOBJ.Close()
                frmSaturationOBJ = Nothing
            End If
        End If
        Return Nothing
    End Function


#Region "Program & Parameters functions"

    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Info.numPrograms
        End Get
    End Property

    ''' <summary>
    ''' The index is stored without a range check. ProgramNames has a single entry, so only 0
    ''' resolves a name.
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
    ''' Param is stored as given, expected normalized 0..1 and not clamped. The factors are then
    ''' recomputed and the editor notified, so every call takes SyncLockOBJ.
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

    Public Overrides Sub Program_EndSetProgram()
        UpdateControls()
    End Sub

    ''' <summary>
    ''' Handlers, such as the editor form's, run synchronously on the calling thread when the event
    ''' is raised.
    ''' </summary>
    Private Sub UpdateControls()
        If Info.HasEditor = False Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub
#End Region

#Region "Extra Functions"
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        ' For example, Saturation 2 is stored as (2 - 0) / (4 - 0) = 0.5, and Gain -6 dB as (-6 +
        ' 12) / 24 = 0.25.
        Program_SetParameter(Index, Functions.NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub

    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            ' Inverse of the stored mapping; for example, a normalized Harmonics of 0.4 gives 0.4
            ' * 0.5 + 0 = 0.2.
            Return Functions.DeNormalizeValue(Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property
#End Region


End Class
End Namespace
