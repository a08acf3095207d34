' Implements an amp-simulator effect as a fixed mono chain of internal stages: graphic EQ,
' saturation, graphic EQ, saturation, graphic EQ. Seven normalized user parameters live in
' ParamValues, and every change goes through Program_SetParameter to UpdateParamsToEffectFormat,
' which maps them onto the stages' own parameters. Init must run before processing: it sizes the
' output buffer, points the first stage at the real input and initializes each stage, while Start
' and Stop forward to the stages. RequestData_Internal pulls the input, runs the stages in chain
' order, adopts the last stage's buffer and copies its single channel into the second channel.
Namespace DrateRix

Public Class FxAmpSim
    Inherits VSTFx


    ''' <summary>
    ''' Processing stages, chained through InputObj in the constructor as GraphEQ1, Saturation1,
    ''' GraphEQ2, Saturation2, GraphEQ3, all in mono mode.
    ''' </summary>
    Private GraphEQ1 As FxGraphicEq
    Private Saturation1 As FxSaturation
    Private GraphEQ2 As FxGraphicEq
    Private Saturation2 As FxSaturation
    Private Compressor1 As FxCompressor
    Private GraphEQ3 As FxGraphicEq

    ''' <summary>
    ''' Typed reference to the custom editor, kept alongside wEditorForm so ShowEditor can hand it
    ''' this effect and Free can close it.
    ''' </summary>
    Private frmAmpSimOBJ As frmAmpSim


    ''' <summary>
    ''' Set by Start, cleared by Stop.
    ''' </summary>
    Private running As Boolean

    ''' <summary>
    ''' Derived from ParamValues on each parameter update: CleanChannel when index 6 exceeds 0.5,
    ''' Boost when index 5 exceeds 0.5.
    ''' </summary>
    Private CleanChannel As Boolean
    Private Boost As Boolean

    Private CurProgramIndex As Integer = 0

    ''' <summary>
    ''' Array positions are the parameter indexes used throughout: 0 Gain, 1 Bass, 2 Middle, 3
    ''' Treble, 4 Master, 5 Boost, 6 Clean Channel.
    ''' </summary>
    Private ParamNames() As String = {"Gain", "Bass", "Middle", "Treble", "Master", "Boost", "Clean Channel"}
    Private ParamLabels() As String = {"%", "", "", "", "", "", ""}
    ''' <summary>
    ''' Starts all zero, so Boost and Clean Channel are off until set; the constructor sets only
    ''' indexes 0 to 4.
    ''' </summary>
    Private ParamValues() As Single = (New Single(ParamNames.Count) {})
    Private ProgramNames() As String = {"Default"}
    ''' <summary>
    ''' Range per parameter index, used only by the denormalized accessors; Master spans -12 to 12,
    ''' the rest 0 to 1.
    ''' </summary>
    Public Shared MinValues() As Single = {0, 0, 0, 0, -12, 0, 0}
    Public Shared MaxValues() As Single = {1, 1, 1, 1, 12, 1, 1}

    Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)

        Me.EffectType = VST_FX_Type.Distortion
        Me.wSampleRate = SampleRate
        Me.InternalEffect = True
        Me.MidiClock = MidiClock

        Me.ObjectID = AudioEngine.AE.IDCounter

        Info = New VST_INFO_Class
        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False
        Info.CanReplacingProcess = True
        Info.dllPath = "gf:AmpSim FX"
        Info.effectName = "AmpSim FX"
        Info.effectVersion = 1
        Info.effectWrittenForVstVersion = 2400
        Info.HasEditor = True
        Info.editorWidth = 310
        Info.editorHeight = 80
        Info.HasTail = True
        Info.isInstrument = False
        ' One input and two outputs match the mono chain whose single channel RequestData_Internal
        ' duplicates into the second channel.
        Info.numInputs = 1
        Info.numOutputs = 2
        Info.numParams = ParamNames.Count
        Info.numPrograms = 0
        Info.productName = "G.F. AmpSim FX"
        Info.vendorName = "G.F. Software"
        Info.usesProgramChunks = False

        Me.DisplayName = Info.effectName

        GraphEQ1 = New FxGraphicEq(SampleRate, MidiClock)
        Saturation1 = New FxSaturation(SampleRate, MidiClock)
        GraphEQ2 = New FxGraphicEq(SampleRate, MidiClock)
        Saturation2 = New FxSaturation(SampleRate, MidiClock)
        GraphEQ3 = New FxGraphicEq(SampleRate, MidiClock)

        ' Pointing GraphEQ1 at this object is provisional; Init replaces it with the real
        ' InputObj.
        GraphEQ1.InputObj = Me
        Saturation1.InputObj = GraphEQ1
        GraphEQ2.InputObj = Saturation1
        Saturation2.InputObj = GraphEQ2
        GraphEQ3.InputObj = Saturation2

        GraphEQ1.MonoMode = True
        Saturation1.MonoMode = True
        GraphEQ2.MonoMode = True
        Saturation2.MonoMode = True
        GraphEQ3.MonoMode = True

        ' Part of these stage defaults is overwritten at the end of the constructor:
        ' UpdateParamsToEffectFormat rewrites saturation parameters 0 and 2, GraphEQ1 parameter 4,
        ' GraphEQ2 parameter 14 and GraphEQ3 parameters 3, 4, 6, 9 and 14.
        Set_GraphEQ1_DefaultParams()
        Saturation1.Program_SetParameter(0, 0.8114285)
        Saturation1.Program_SetParameter(1, 0.6028572)
        Saturation1.Program_SetParameter(2, 0.5)

        Set_GraphEQ2_DefaultParams()
        Saturation2.Program_SetParameter(0, 0.5085714)
        Saturation2.Program_SetParameter(1, 0.3628571)
        Saturation2.Program_SetParameter(2, 0.5)

        Set_GraphEQ3_DefaultParams()

        ' The stages must already exist here, because each call runs UpdateParamsToEffectFormat.
        ' With Gain 0.3 and the clean channel off, both saturations get 0.3 * 0.8 + 0.2 = 0.44 and
        ' GraphEQ1 parameter 4 becomes 0.6 - 0.4 * 0.44 = 0.424.
        Program_SetParameter(0, 0.3)
        Program_SetParameter(1, 0.5)
        Program_SetParameter(2, 0.5)
        Program_SetParameter(3, 0.5)
        Program_SetParameter(4, 0.5)
    End Sub

    ''' <summary>
    ''' Fixed voicing for the first EQ; parameter 4 is later replaced by the gain-dependent value.
    ''' </summary>
    Private Sub Set_GraphEQ1_DefaultParams()
        GraphEQ1.Program_SetParameter(0, 1)
        GraphEQ1.Program_SetParameter(1, 1 / 16)
        GraphEQ1.Program_SetParameter(2, 0)
        GraphEQ1.Program_SetParameter(3, 0)
        GraphEQ1.Program_SetParameter(4, 0.2647059)
        GraphEQ1.Program_SetParameter(5, 0.5)
        GraphEQ1.Program_SetParameter(6, 0.5)
        GraphEQ1.Program_SetParameter(7, 0.5)
        GraphEQ1.Program_SetParameter(8, 0.5)
        GraphEQ1.Program_SetParameter(9, 0.5)
        GraphEQ1.Program_SetParameter(10, 0.5)
        GraphEQ1.Program_SetParameter(11, 0.5)
        GraphEQ1.Program_SetParameter(12, 0)
        GraphEQ1.Program_SetParameter(13, 0.4117647)
        GraphEQ1.Program_SetParameter(14, 0.5)
    End Sub

    Private Sub Set_GraphEQ2_DefaultParams()
        GraphEQ2.Program_SetParameter(0, 1)
        GraphEQ2.Program_SetParameter(1, 1 / 16)
        GraphEQ2.Program_SetParameter(2, 0)
        GraphEQ2.Program_SetParameter(3, 0.5)
        GraphEQ2.Program_SetParameter(4, 0.4509804)
        GraphEQ2.Program_SetParameter(5, 0.372549)
        GraphEQ2.Program_SetParameter(6, 0.3235294)
        GraphEQ2.Program_SetParameter(7, 0.4705882)
        GraphEQ2.Program_SetParameter(8, 0.509804)
        GraphEQ2.Program_SetParameter(9, 0.5)
        GraphEQ2.Program_SetParameter(10, 0.5)
        GraphEQ2.Program_SetParameter(11, 0.5)
        GraphEQ2.Program_SetParameter(12, 0)
        GraphEQ2.Program_SetParameter(13, 0.4117647)
        GraphEQ2.Program_SetParameter(14, 0.5)
    End Sub

    ''' <summary>
    ''' Parameters 3, 4, 6, 9 and 14 of this EQ are driven by Bass, Middle, Treble and Master, so
    ''' their values here are replaced as soon as parameters are applied.
    ''' </summary>
    Private Sub Set_GraphEQ3_DefaultParams()
        GraphEQ3.Program_SetParameter(0, 1)
        GraphEQ3.Program_SetParameter(1, 1 / 16)
        GraphEQ3.Program_SetParameter(2, 0)
        GraphEQ3.Program_SetParameter(3, 0.509804)
        GraphEQ3.Program_SetParameter(4, 0.5)
        GraphEQ3.Program_SetParameter(5, 0.5)
        GraphEQ3.Program_SetParameter(6, 0.4803922)
        GraphEQ3.Program_SetParameter(7, 0.4509804)
        GraphEQ3.Program_SetParameter(8, 0.5)
        GraphEQ3.Program_SetParameter(9, 0.5)
        GraphEQ3.Program_SetParameter(10, 0.1666667)
        GraphEQ3.Program_SetParameter(11, 0.3333333)
        GraphEQ3.Program_SetParameter(12, 1)
        GraphEQ3.Program_SetParameter(13, 0.2352941)
        GraphEQ3.Program_SetParameter(14, 0.5)
    End Sub

    ''' <summary>
    ''' Builds the editor on the first call only; later calls just show it if hidden and bring it
    ''' forward.
    ''' </summary>
    Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        Dim DefaultLayout As Boolean = False
        If wEditorForm Is Nothing Then
            frmAmpSimOBJ = New frmAmpSim
            wEditorForm = frmAmpSimOBJ

            wEditorForm.VST = Me
            frmAmpSimOBJ.VSTAmpSim = Me
            wEditorForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False

            If Info.HasEditor <> True Then
                'Create new generic plugin interface
                wEditorForm = New frmVSTHolder
                wEditorForm.VST = Me
                wEditorForm.CreateGUI(Me)
            End If


            ' Centers the editor on the owner: an owner at Left 100 with Width 800 and an editor
            ' 310 wide give Left = 100 + 400 - 155 = 345.
            If Not OwnerForm Is Nothing Then
                wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (wEditorForm.Width / 2)
                wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (wEditorForm.Height / 2)
            End If

            wEditorForm.Text = DisplayName
            If Bypass Then wEditorForm.btnBypass.Checked = True

            DefaultLayout = True
        End If

        If wEditorForm.Visible = False Then
            If Not Owner Is Nothing Then
                wEditorForm.Show(Owner)
            Else
                wEditorForm.Show()
            End If
        End If

        wEditorForm.BringToFront()

        ' Only a newly created editor needs this so its controls pick up the current values.
        If DefaultLayout Then UpdateControls()
    End Sub

    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)

        ' Clean Channel forces the stored Boost value to 0, so reading parameter 5 back reports
        ' Boost off while the clean channel is on.
        CleanChannel = (ParamValues(6) > 0.5)
        If CleanChannel = True Then
            ParamValues(5) = 0
        End If

        UpdateParamsToEffectFormat()
    End Sub

    ''' <summary>
    ''' Recomputes every stage parameter from the whole ParamValues array rather than only the
    ''' changed one, so the order in which parameters were set does not affect the result; the stage
    ''' updates run as one block under SyncLockOBJ.
    ''' </summary>
    Private Sub UpdateParamsToEffectFormat()
        SyncLock SyncLockOBJ
            CleanChannel = (ParamValues(6) > 0.5)
            Boost = (ParamValues(5) > 0.5)

            Dim TmpGain As Single

            ' Clean: Gain 0 to 1 maps onto 0.025 to 0.125 (Gain 0.3 gives 0.055), Saturation2
            ' parameter 2 is 0.75, and Boost is ignored with GraphEQ2 gain held at 0.5.
            If CleanChannel = True Then
                TmpGain = (ParamValues(0) * 0.1) + 0.025
                Saturation1.Program_SetParameter(0, TmpGain)
                Saturation2.Program_SetParameter(0, TmpGain)
                Saturation2.Program_SetParameter(2, 0.75)
                GraphEQ2.Program_SetParameter(14, 0.5) 'G_Gain
            Else
                ' Drive: Gain 0 to 1 maps onto 0.2 to 1.0, Saturation2 parameter 2 drops to 0.25,
                ' and Boost raises GraphEQ2 parameter 14 from 0.5 to 1.
                TmpGain = (ParamValues(0) * 0.8) + 0.2
                Saturation1.Program_SetParameter(0, TmpGain)
                Saturation2.Program_SetParameter(0, TmpGain)
                Saturation2.Program_SetParameter(2, 0.25)
                If Boost Then
                    GraphEQ2.Program_SetParameter(14, 1) 'G_Gain
                Else
                    GraphEQ2.Program_SetParameter(14, 0.5) 'G_Gain
                End If
            End If

            ' Falls as gain rises, from 0.6 at TmpGain 0 to 0.2 at TmpGain 1; the clean value
            ' 0.055 gives 0.578.
            GraphEQ1.Program_SetParameter(4, 0.6 - (0.4 * TmpGain)) 'G_PicHz

            ' Bass feeds two EQ3 bands, so both move together.
            GraphEQ3.Program_SetParameter(3, ParamValues(1)) 'G_Low = Bass
            GraphEQ3.Program_SetParameter(4, ParamValues(1)) 'G_LMid = Bass
            GraphEQ3.Program_SetParameter(6, ParamValues(2)) 'G_HMid = Middle
            GraphEQ3.Program_SetParameter(9, ParamValues(3)) 'Treble
            GraphEQ3.Program_SetParameter(14, ParamValues(4)) 'G_Gain = Master

        End SyncLock
    End Sub


    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        ' In RequestData mode the input is pulled first, and anything but a valid result aborts
        ' without processing.
        If workMode = workMode_Enum.RequestData Then
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then Return RequestDataResult.False
        End If


        ' Bypass copies RequestedSamples * TotalChannels values straight from the input buffer and
        ' skips every stage.
        If wByPass Then
            Array.Copy(InputObj.Buffer, 0, Buffer, 0, RequestedSamples * TotalChannels)
            Return RequestDataResult.Valid
        End If

        ' Called in chain order so each stage runs after the stage that feeds it.
        GraphEQ1.RequestData(SampleNumber, RequestedSamples)
        Saturation1.RequestData(SampleNumber, RequestedSamples)
        GraphEQ2.RequestData(SampleNumber, RequestedSamples)
        Saturation2.RequestData(SampleNumber, RequestedSamples)
        GraphEQ3.RequestData(SampleNumber, RequestedSamples)

        ' Buffer now refers to GraphEQ3's array itself instead of the one allocated in Init, so
        ' the copy below writes into that stage's buffer.
        Me.Buffer = GraphEQ3.Buffer

        ' Duplicates the mono result into the second channel region starting at wBufferSize: with
        ' wBufferSize 512 and 512 requested samples, values 0 to 511 go to 512 to 1023.
        Array.Copy(Buffer, 0, Buffer, wBufferSize, RequestedSamples)

        Return RequestDataResult.Valid
    End Function


    ''' <summary>
    ''' No external library is loaded for this built-in effect; it always reports success.
    ''' </summary>
    Overrides Function LoadVST(ByVal dllPath As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Sets wBufferSize, which RequestData_Internal uses as the second-channel offset, so it must
    ''' run before processing.
    ''' </summary>
    Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate

        Dim TotalBufferLength As Integer
        ' Room for at least two channels: BufferSize_Samples 512 with two outputs gives 1024.
        If Info.numOutputs >= 2 Then
            TotalBufferLength = (BufferSize_Samples * Info.numOutputs)
        Else
            TotalBufferLength = (BufferSize_Samples * 2)
        End If

        ReDim Buffer(TotalBufferLength)

        ' The input is initialized only in RequestData mode and only when the caller asks for the
        ' chain or InitializeInputs is set; a failure sets ErrorString and returns before any
        ' stage is touched.
        If workMode = workMode_Enum.RequestData And (InitNextChildObj Or InitializeInputs) Then
            If InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                ErrorString = "Error starting InputObj"
                Return False
            End If
        End If

        ' Parameters reach the stages before they are initialized.
        UpdateParamsToEffectFormat()

        ' Stages get InitNextChildObj False so they do not initialize the input a second time.
        GraphEQ1.InputObj = InputObj
        GraphEQ1.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
        Saturation1.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
        GraphEQ2.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
        Saturation2.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
        GraphEQ3.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)

        Return True
    End Function


    ''' <summary>
    ''' Starts the stages in chain order and always reports success; Stop mirrors it.
    ''' </summary>
    Overrides Function Start() As Boolean
        GraphEQ1.Start()
        Saturation1.Start()
        GraphEQ2.Start()
        Saturation2.Start()
        GraphEQ3.Start()
        running = True

        Return True
    End Function

    Overrides Function [Stop]() As Boolean
        GraphEQ1.Stop()
        Saturation1.Stop()
        GraphEQ2.Stop()
        Saturation2.Stop()
        GraphEQ3.Stop()
        running = False

        Return True
    End Function

    Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' Only a permanent release closes the editor; a temporary release leaves the form open.
        If TemporaryRelease = False Then
            If frmAmpSimOBJ IsNot Nothing Then
                frmAmpSimOBJ.Close()
                frmAmpSimOBJ = Nothing
            End If
        End If

        Return True
    End Function


#Region "EffectGUI events"
    ''' <summary>
    ''' Raised by UpdateControls on parameter and program changes so the editor can refresh its
    ''' controls.
    ''' </summary>
    Public Event evUpdateControls()

#End Region

#Region "VST Program/Parameter implementation"

    Public Overrides ReadOnly Property Program_Count() As Integer
        Get

            ' Reports numPrograms, which the constructor sets to 0, although ProgramNames holds
            ' one name.
            Return Info.numPrograms
        End Get
    End Property

    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        ' Stored without a range check; Program_GetCurrentProgramName indexes ProgramNames with
        ' it, where only 0 exists.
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
    ''' Default property, so the effect can be indexed directly; returns the stored normalized
    ''' value.
    ''' </summary>
    Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
        Get
            Return ParamValues(Index)
        End Get
    End Property

    'Param Value - normalized, 0.0 to 1.0
    Public Function Program_GetParameter(ByVal Index As Integer) As Single
        Return ParamValues(Index)
    End Function

    'Program Name
    Public Overrides ReadOnly Property Program_GetProgramName(ByVal Index As Integer) As String
        Get
            Return ProgramNames(Index)
        End Get
    End Property

    'Program Name
    Public Overrides ReadOnly Property Program_GetCurrentProgramName() As String
        Get
            Return ProgramNames(CurProgramIndex)
        End Get
    End Property

    'Param Value
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        ' Stored normalized; ParamChanged then reapplies all parameters to the stages before the
        ' editor is told to refresh.
        ParamValues(Index) = Param

        ParamChanged(Index, Param)

        'Update user interface
        UpdateControls()
    End Sub

    'Param Name
    Public Overrides ReadOnly Property Program_GetParamName(ByVal Index As Integer) As String
        Get
            Return ParamNames(Index)
        End Get
    End Property

    'Param Label
    Public Overrides ReadOnly Property Program_GetParamLabel(ByVal Index As Integer) As String
        Get
            Return ParamLabels(Index)
        End Get
    End Property

    'Param Display
    Public Overrides ReadOnly Property Program_GetParamDisplay(ByVal Index As Integer) As String
        Get
            ' No formatted display text is produced for any parameter.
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
        ' Does nothing without an editor; otherwise notifies listeners of evUpdateControls.
        If Info.HasEditor = False Then Return
        RaiseEvent evUpdateControls()
    End Sub

    'Normalized Param - 0.0 to 1.0
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        ' Takes a value in the MinValues/MaxValues range for Index, normalizes it and stores it
        ' through Program_SetParameter so the stages are updated too.
        Program_SetParameter(Index, AudioEngine.FxUtil.Functions.NormalizeValue(CSng(Param), MinValues(Index), MaxValues(Index)))
    End Sub

    'DeNormalized Param Value - using MinValues() & MaxValues() as reference
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            ' Inverse of the setter above: reads the stored normalized value and maps it back onto
            ' the MinValues/MaxValues range.
            Return AudioEngine.FxUtil.Functions.DeNormalizeValue(Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property


#End Region


End Class

End Namespace
