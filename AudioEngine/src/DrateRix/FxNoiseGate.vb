' A stereo noise gate that runs inside the engine as an internal effect, with no plugin library
' behind it. Four normalized parameters (attack, release, threshold, reduction) live in
' ParamValues. Each change goes through Program_SetParameter, which recomputes the per-sample ramp
' constants in UpdateParamsToEffectFormat and raises evUpdateControls for the editor form.
' RequestData_Internal pulls a planar stereo block from InputObj, compares the summed level of
' each sample with the threshold, and divides both channels by a reduction factor that ramps
' between 1 and MaxReductionFactor. CurReduction and avgLinear are exposed to the editor's meters
' through CurReduction_dB and Avg_dB.
Imports AudioEngine.FxUtil

Namespace DrateRix
Public Class FxNoiseGate : Inherits VSTFx
    Public AttackMS As Single = 6.25
    Public ReleaseMS As Single = 50
    Public Threshold_dB As Single = -16
    Public Reduction As Single = 6

    ''' <summary>
    ''' Ramp lengths in samples, derived from AttackMS and ReleaseMS at the current sample rate.
    ''' </summary>
    Private AttackSamples, ReleaseSamples As Integer
    ''' <summary>
    ''' Linear amplitude threshold, 10^(Threshold_dB/20); -16 dB gives about 0.158.
    ''' </summary>
    Private Threshold As Double
    Private MaxReductionFactor As Double
    ''' <summary>
    ''' Per-sample change of CurReduction, so that the full span from 1 to MaxReductionFactor is
    ''' crossed in AttackSamples or ReleaseSamples.
    ''' </summary>
    Private AttackStep, ReleaseStep As Double
    ''' <summary>
    ''' Current divisor applied to the output, kept between 1 (no reduction) and MaxReductionFactor.
    ''' </summary>
    Private CurReduction As Double
    ''' <summary>
    ''' Mean absolute summed level of the last processed block, read by the level meter.
    ''' </summary>
    Private avgLinear As Double
    Private frmNoiseGateOBJ As frmNoiseGate

    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)
        Me.EffectType = VST_FX_Type.Gate
        ' A zero rate would make the ramp sample counts zero in the parameter calls below.
        If wSampleRate = 0 Then wSampleRate = 44100

        Me.InternalEffect = True
        Me.MidiClock = MidiClock

        ObjectID = AE.IDCounter

        Info = New VSTFx.VST_INFO_Class
        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False
        Info.CanReplacingProcess = True
        Info.dllPath = "gf:noise gate"
        Info.effectName = "Noise Gate"
        Info.effectVersion = 1
        Info.effectWrittenForVstVersion = 2400
        Info.HasEditor = True
        Info.editorWidth = 350
        Info.editorHeight = 136
        Info.HasTail = False
        Info.isInstrument = False
        Info.numInputs = 2
        Info.numOutputs = 2
        ' Four parameters, one per ParamNames entry.
        Info.numParams = Me.ParamNames.Count
        Info.numPrograms = 0
        Info.productName = "Northwind Noise Gate"
        Info.vendorName = "Northwind Audio"

        Info.usesProgramChunks = False
        Me.DisplayName = Me.Info.effectName

        ' These engineering values (18 ms, 1000 ms, -16 dB, 10 dB) replace the field defaults,
        ' because each call recomputes AttackMS, ReleaseMS, Threshold_dB and Reduction from
        ' ParamValues.
        Program_SetDeNormalizedParameter(0, 18)
        Program_SetDeNormalizedParameter(1, 1000)
        Program_SetDeNormalizedParameter(2, -16)
        Program_SetDeNormalizedParameter(3, 10)
    End Sub

    ''' <summary>
    ''' Reduction factor expressed in dB for the reduction meter; the editor takes its absolute
    ''' value.
    ''' </summary>
    Public ReadOnly Property CurReduction_dB As Double
        Get
            Return dB_Functions.Get_dB_from_Factor(Me.CurReduction)
        End Get
    End Property
    ''' <summary>
    ''' Level of the last block in dB, with the linear average first divided by 0.707.
    ''' </summary>
    Public ReadOnly Property Avg_dB As Double
        Get
            Return dB_Functions.Get_dB_from_Value(Me.avgLinear / 0.707)
        End Get
    End Property

    'debug
    Public dbg_DryRightSide As Boolean
    Private dbg_ConsoleOutputCounter As Integer

    ''' <summary>
    ''' Bounds per parameter index, used for normalizing and by the editor controls; for the
    ''' threshold the first bound (-3) is greater than the second (-36).
    ''' </summary>
    Public Shared MinValues() As Single = {0.01, 5, -3, 2}
    Public Shared MaxValues() As Single = {100, 2000, -36, 24}

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate
        ' The planar layout needs BufferSize_Samples values per channel, and at least two channels
        ' are reserved because processing writes both halves.
        Dim Len As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then Len = BufferSize_Samples * 2
        ReDim Buffer(Len)

        ' Upstream objects are initialized only in pull mode and only when the caller or
        ' InitializeInputs asks for it; a failure sets ErrorString and aborts.
        If Me.workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj = True Or Me.InitializeInputs) Then
            If Not Me.InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
                ErrorString = "Error starting InputObj"
                Return False
            End If

            If Not Me.SideChainInput Is Nothing AndAlso _
                Not Me.SideChainInput.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
                ErrorString = "Error starting SideChainInput"
                Return False
            End If
        End If

        ' Recomputed once the sample rate is known, since the ramp lengths are counted in samples:
        ' 18 ms is 794 samples at 44100 Hz but 864 at 48000 Hz.
        UpdateParamsToEffectFormat()


        Return True
    End Function


    Public Overrides Function Start() As Boolean
        ' Processing starts at full reduction, so the gate opens over the attack ramp and the
        ' first samples are not passed through at unity gain.
        CurReduction = MaxReductionFactor
        avgLinear = 0
        Return True
    End Function


    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        ' In pull mode the input block must be valid first; any other result is reported as False
        ' without writing the output.
        If Me.workMode = workMode_Enum.RequestData AndAlso InputObj.RequestData(SampleNumber, RequestedSamples) <> DataFlow_ParentClass.RequestDataResult.Valid Then Return DataFlow_ParentClass.RequestDataResult.[False]

        ' Bypass copies both channels unchanged and leaves CurReduction and avgLinear as they
        ' were, so the meters hold their last values.
        If Me.wByPass Then
            Array.Copy(InputObj.Buffer, Me.Buffer, RequestedSamples * Me.TotalChannels)
            Return DataFlow_ParentClass.RequestDataResult.Valid
        End If

        Dim avg As Double = 0
        With InputObj
            For n As Integer = 0 To RequestedSamples - 1
                ' The detector value is the absolute mid signal; channel 0 occupies
                ' Buffer(0..RequestedSamples-1) and channel 1 follows it. For L=0.2 and R=0.1, v
                ' is 0.15, which is below the 0.158 of a -16 dB threshold.
                Dim v As Single = Math.Abs((.Buffer(n) / 2) + (.Buffer(n + RequestedSamples) / 2))
                avg += Math.Abs(v)
                Dim SupressMult As Double = 1
                ' Below the threshold the reduction grows by ReleaseStep up to MaxReductionFactor,
                ' closing the gate. At or above it, the reduction shrinks by AttackStep down to 1,
                ' opening it; a sample exactly at the threshold counts as above.
                If v < Me.Threshold Then
                    CurReduction += Me.ReleaseStep
                    If CurReduction > Me.MaxReductionFactor Then CurReduction = Me.MaxReductionFactor
                    SupressMult = CurReduction
                Else
                    CurReduction -= Me.AttackStep
                    If CurReduction < 1 Then CurReduction = 1
                    SupressMult = CurReduction
                End If

                ' Dividing by the factor keeps 1 as unity gain, and both channels get the same
                ' divisor.
                Me.Buffer(n) = .Buffer(n) / SupressMult
                Me.Buffer(n + RequestedSamples) = .Buffer(n + RequestedSamples) / SupressMult

            Next
        End With

        ' The guard stops an empty request from dividing by zero; avg then stays 0.
        If RequestedSamples > 0 Then avg /= RequestedSamples
        Me.avgLinear = avg

        If Me.dbg_DryRightSide Then
            ' Debug option that overwrites the processed right channel with the dry input.
            Array.Copy(Me.InputObj.Buffer, RequestedSamples, Me.Buffer, RequestedSamples, RequestedSamples)
        End If

        Return DataFlow_ParentClass.RequestDataResult.Valid
    End Function




    ''' <summary>
    ''' The form is created and laid out only once: it is sized to the declared editor area plus its
    ''' toolstrip and centred over OwnerForm. Later calls only show it again and bring it forward.
    ''' Controls are pushed here only after creation, because later parameter changes reach the form
    ''' through evUpdateControls.
    ''' </summary>
    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        Dim ConfigureControls As Boolean = False
        If Me.wEditorForm Is Nothing Then
            Me.frmNoiseGateOBJ = New frmNoiseGate
            Me.wEditorForm = Me.frmNoiseGateOBJ
            Me.wEditorForm.VST = Me
            Me.frmNoiseGateOBJ.VSTNoiseGate = Me
            Me.wEditorForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
            Me.wEditorForm.MaximizeBox = False
            If Me.Info.HasEditor Then
                Me.wEditorForm.ClientSize = New Size(Me.Info.editorWidth, Me.Info.editorHeight + Me.wEditorForm.ToolStrip1_Height)
            Else
                Me.wEditorForm.CreateGUI(Me)
            End If
            If Not OwnerForm Is Nothing Then
                Me.wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2 - Me.wEditorForm.Width / 2)
                Me.wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2 - Me.wEditorForm.Height / 2)
            End If
            Me.wEditorForm.Text = Me.DisplayName
            If Me.Bypass Then Me.wEditorForm.btnBypass.Checked = True
            ConfigureControls = True
        End If

        If Not Me.wEditorForm.Visible Then
            If Not Owner Is Nothing Then
                Me.wEditorForm.Show(Owner)
            Else
                Me.wEditorForm.Show()
            End If
        End If

        Me.wEditorForm.BringToFront()
        If ConfigureControls Then Me.UpdateControls()
    End Sub

    ''' <summary>
    ''' Any parameter change rebuilds every derived value; the index and value arguments are not
    ''' used.
    ''' </summary>
    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        Me.UpdateParamsToEffectFormat()
    End Sub


    Private ParamNames() As String = {"Attack", "Release", "Threshold", "Reduction"}
    Private ParamLabels() As String = {"ms", "ms", "dB", "dB"}
    ''' <summary>
    ''' Normalized values as stored by Program_SetParameter; indices 0 to 3 match ParamNames.
    ''' </summary>
    Private ParamValues(ParamNames.Count) As Single

    Private CurProgramIndex As Integer = 0
    Private ProgramNames() As String = {"Default"}

    ''' <summary>
    ''' Nothing is loaded for an internal effect, so this reports success directly.
    ''' </summary>
    Public Overrides Function LoadVST(ByVal dllPath As String) As Boolean
        Return True
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' A temporary release keeps the editor open; a full release closes it and drops the
        ' reference.
        If TemporaryRelease = False Then
            If Not Me.frmNoiseGateOBJ Is Nothing Then
                Me.frmNoiseGateOBJ.Close()
                Me.frmNoiseGateOBJ = Nothing
            End If
        End If
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        ' Only the level is cleared; CurReduction keeps its value until Start or the next
        ' parameter change.
        Me.avgLinear = 0
        Return True
    End Function


    Private Sub UpdateParamsToEffectFormat()
        ' The derived values are recomputed as one block under SyncLockOBJ, so other holders of
        ' that lock never see a half-updated set.
        SyncLock SyncLockOBJ
            Me.AttackMS = Functions.DeNormalizeValue(ParamValues(0), MinValues(0), MaxValues(0))
            Me.ReleaseMS = Functions.DeNormalizeValue(ParamValues(1), MinValues(1), MaxValues(1))
            Me.Threshold_dB = Functions.DeNormalizeValue(ParamValues(2), MinValues(2), MaxValues(2))
            Me.Reduction = Functions.DeNormalizeValue(ParamValues(3), MinValues(3), MaxValues(3))

            ' A threshold above -1 dB raises an exception, and by then the four engineering values
            ' have already been overwritten.
            If Me.Threshold_dB > -1 Then Throw New System.Exception("Invalid Threshold")

            Me.MaxReductionFactor = dB_Functions.Get_Factor_from_dB(Me.Reduction)
            ' CInt rounds to the nearest integer, so 6.25 ms at 44100 Hz is 275.625 samples and
            ' becomes 276. A zero count, as 0.01 ms gives, makes the step an infinite Double when
            ' MaxReductionFactor exceeds 1, so the clamp is reached in one sample.
            Me.AttackSamples = CInt(CSng(AttackMS * wSampleRate / 1000))
            Me.ReleaseSamples = CInt(CSng(ReleaseMS * wSampleRate / 1000))
            Me.Threshold = Math.Pow(10, Threshold_dB / 20)

            Me.AttackStep = (MaxReductionFactor - 1) / AttackSamples
            Me.ReleaseStep = (MaxReductionFactor - 1) / ReleaseSamples
            ' Each recalculation restarts at full reduction, so a parameter change briefly closes
            ' the gate.
            Me.CurReduction = MaxReductionFactor
        End SyncLock

    End Sub

    ''' <summary>
    ''' Raised after parameter or program changes so the editor can read the values again.
    ''' </summary>
    Public Event evUpdateControls()

    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Info.numPrograms
        End Get
    End Property
    ''' <summary>
    ''' Only index 0 has a name in ProgramNames, and the index is stored without checking.
    ''' </summary>
    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        Me.CurProgramIndex = Index
        Me.UpdateControls()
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
    ''' Param is a normalized value; it is stored, turned into effect values and pushed to the
    ''' editor.
    ''' </summary>
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        ParamValues(Index) = Param
        Me.ParamChanged(Index, Param)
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
        ' There is nothing to notify when the effect declares no editor.
        If Not Me.Info.HasEditor Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub

    ''' <summary>
    ''' Takes a value in the parameter's own unit, such as milliseconds, and normalizes it against
    ''' MinValues and MaxValues for that index before storing it.
    ''' </summary>
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        Me.Program_SetParameter(Index, Functions.NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub
    ''' <summary>
    ''' Inverse of Program_SetDeNormalizedParameter, used by the editor to show values in their
    ''' units.
    ''' </summary>
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return Functions.DeNormalizeValue(Me.Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property

End Class
End Namespace
