' Implements a stereo chorus as a built-in effect that fits the same host interface as loaded VST
' effects and keeps three normalized parameters (rate, delay, mix). Parameter writes follow one
' path: they are stored normalized, turned into real units with MinValues/MaxValues, then pushed
' under SyncLockOBJ into a DelayObj with a modulating LFO. Init sizes the buffer, initializes the
' delay and applies the current parameters, and Start and Stop switch the delay on and off. Each
' audio request copies the input, runs the delay on the copy, and blends it with the untouched
' input. The editor form reads values back through the evUpdateControls event.
Namespace DrateRix
Public Class FxChorus

    Inherits VSTFx

    ''' <summary>
    ''' Rate in Hz, rounded to two decimals; it is filled only by UpdateParamsToEffectFormat and is
    ''' not written directly to set the effect.
    ''' </summary>
    Public Freq As Double
    Public DelayMS As Double
    Public Mix As Double

    Private frmChorusOBJ As frmChorus
    Private running As Boolean

    Private DelayObj As FxUtil.DelayObj = New FxUtil.DelayObj
#Region "INIT"
    ''' <summary>
    ''' The constructor can read ParamNames.Count because VB runs field initializers after
    ''' MyBase.New and before the rest of the constructor body.
    ''' </summary>
    Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)

        MyBase.New(SampleRate, MidiClock)

        EffectType = VST_FX_Type.Chorus

        wSampleRate = SampleRate

        InternalEffect = True
        Me.MidiClock = MidiClock

        Me.ObjectID = IDCounter

        Me.Info = New VST_INFO_Class
        With Me.Info
            .CanDO_midiProgramNames = False
            .CanDO_receiveVstEvents = False
            .CanDO_receiveVstMidiEvent = False
            .CanReplacingProcess = True
            .dllPath = "gf:Chorus"
            .effectName = "Chorus"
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
            .productName = "Example Ensemble"
            .vendorName = "Example Audio Labs"
            .usesProgramChunks = False
        End With

        Me.DisplayName = Me.Info.effectName

        ' ---------------   SET PARAM DEFAULT VALUES
        Program_SetDeNormalizedParameter(0, 1.5)
        ' The delay parameter is not given a default here, so it keeps whatever ParamValues(1)
        ' already holds; each of these calls also runs UpdateParamsToEffectFormat and raises
        ' evUpdateControls.
        Program_SetDeNormalizedParameter(2, 0.5)

    End Sub

    ''' <summary>
    ''' Ranges by parameter index (0 = rate in Hz, 1 = delay in ms, 2 = mix fraction); the
    ''' denormalize and normalize helpers and the editor's controls all read these arrays.
    ''' </summary>
    Public Shared MinValues As Single() = New Single() {0.1F, 10, 0}
    Public Shared MaxValues As Single() = New Single() {4.0F, 30.0F, 1.0F}

#End Region

#Region "EDITOR CODE"

    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)


        If Me.DisplayName = "" Then

        End If

        Dim ShowedNow As Boolean = False

        ' The form is built only on the first call; later calls just show the existing window
        ' again and bring it to the front.
        If Me.wEditorForm Is Nothing Then

            frmChorusOBJ = New frmChorus
            Me.wEditorForm = frmChorusOBJ
            Me.wEditorForm.VST = Me

            Me.frmChorusOBJ.VSTChorus = Me


            Me.wEditorForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
            Me.wEditorForm.MaximizeBox = False


            ' -------- Chorus has internal editor

            If Me.Info.HasEditor Then

            Else

                Me.wEditorForm = New frmVSTHolder 'needs its own GUI with Form that holds a BaseClass
                Me.wEditorForm.VST = Me
                Me.wEditorForm.CreateGUI(Me)

            End If


            If OwnerForm Is Nothing = False Then
                ' Centers the editor over the owner form: an owner at Left 100 that is 800 wide,
                ' with a 310-wide editor, gives Left 100 + 400 - 155 = 345.
                Me.wEditorForm.Left = OwnerForm.Left + OwnerForm.Width / 2 - Me.wEditorForm.Width / 2
                Me.wEditorForm.Top = OwnerForm.Top + OwnerForm.Height / 2 - Me.wEditorForm.Height / 2
            End If

            Me.wEditorForm.Text = Me.DisplayName

            If Me.Bypass Then Me.wEditorForm.btnBypass.Checked = True

            ShowedNow = True

        End If

        If Me.wEditorForm.Visible = False Then
            If Owner Is Nothing = False Then
                Me.wEditorForm.Show(Owner)
            Else
                Me.wEditorForm.Show()
            End If

        End If

        Me.wEditorForm.BringToFront()

        ' Controls are refreshed only for a newly created form, so they start with the current
        ' parameter values.
        If ShowedNow Then Me.UpdateControls()

    End Sub

#End Region

#Region "PARAMS"

    Private ParamNames As String() = New String() {"Freq", "Delay", "Mix"}
    Private ParamLabels As String() = New String() {"Hz", "MS", "%"}

    ''' <summary>
    ''' Holds normalized values as Program_SetParameter stores them;
    ''' Program_GetDeNormalizedParamValue converts them back to real units.
    ''' </summary>
    Private ParamValues As Single() = New Single(ParamNames.Count()) {}


    Public Event evUpdateControls()

    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)

        UpdateParamsToEffectFormat()

    End Sub

    Private Sub UpdateParamsToEffectFormat()
        ' All delay settings are rewritten together while SyncLockOBJ is held, so any code locking
        ' the same object never sees a half-updated set.
        SyncLock SyncLockOBJ
            Freq = Me.Program_GetDeNormalizedParamValue(0)
            Freq = Math.Round(Freq, 2)
            DelayMS = Me.Program_GetDeNormalizedParamValue(1)
            DelayMS = Math.Round(DelayMS, 2)
            Mix = Me.Program_GetDeNormalizedParamValue(2)
            Mix = Math.Round(Mix, 4)

            Me.DelayObj.DelayMS_L = Me.DelayMS
            ' The right channel runs 4 ms behind the left, so a 10 ms delay gives 10 ms left and
            ' 14 ms right, which widens the stereo image.
            Me.DelayObj.DelayMS_R = Me.DelayMS + 4
            Me.DelayObj.LFO_Frec = Me.Freq
            Me.DelayObj.FeedbackFactor_L = 0.2
            Me.DelayObj.FeedbackFactor_R = 0.2
            Me.DelayObj.DryMix_L = 0.8
            Me.DelayObj.DryMix_R = 0.8

            Me.DelayObj.UseLFO = True
            Me.DelayObj.GlobalVolume = 0.8

        End SyncLock
    End Sub

#End Region

#Region "PROCESS"

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult


        ' In RequestData mode the effect pulls its input first, and any result other than Valid
        ' stops processing for this block.
        If Me.workMode = VSTFx.workMode_Enum.RequestData Then
            If Me.InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then Return RequestDataResult.[False]
        End If
        Array.Copy(Me.InputObj.Buffer, Me.Buffer, RequestedSamples * Me.TotalChannels)
        ' When bypassed the block is returned as an unprocessed copy of the input.
        If Me.wByPass Then Return RequestDataResult.Valid

        Dim wet, dry As Double


        ' Mix is scaled so the wet share never goes above 0.7: Mix 0.5 gives wet 0.35 and dry
        ' 0.65, and Mix 1 gives wet 0.7 and dry 0.3.
        wet = Math.Round(Me.Mix * 0.7, 2)
        dry = 1 - wet

        ' The delay overwrites the copy in Buffer, so the original signal stays available in
        ' InputObj.Buffer for the dry half of the blend.
        Me.DelayObj.ProcessDataReplace(Me.Buffer, RequestedSamples)
        FxUtil.Functions.SumBuffers(Me.InputObj.Buffer, Me.Buffer, RequestedSamples * 2, CSng(dry), CSng(wet))

        Return RequestDataResult.Valid

    End Function

#End Region

#Region "VST INIT FUNCTIONS"


    Public Overrides Function LoadVST(ByVal dllPath As String) As Boolean
        Return True

    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean


        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate

        Dim TotalSamples As Integer
        ' The buffer holds interleaved samples for all outputs and always has room for at least
        ' two channels.
        TotalSamples = BufferSize_Samples * Me.Info.numOutputs
        If Me.Info.numOutputs < 2 Then TotalSamples = BufferSize_Samples * 2

        ReDim Buffer(TotalSamples)

        If Me.workMode = VSTFx.workMode_Enum.RequestData Then
            ' Inputs are initialized only when the caller asks for the chain to be initialized or
            ' this effect requests it.
            If (InitNextChildObj Or Me.InitializeInputs) Then
                If Me.InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                    Me.ErrorString = "Error starting InputObj"
                    Return False
                End If
            End If
        End If

        Me.DelayObj.Init(EngineSampleRate)

        ' Parameters are applied after DelayObj.Init, so the delay starts with the current
        ' settings at the new sample rate.
        UpdateParamsToEffectFormat()

        Return True
    End Function

    Public Overrides Function Start() As Boolean
        Me.DelayObj.Start()
        Me.running = True
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean

        Me.DelayObj.Stop()
        Me.running = False
        Return True
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' A temporary release keeps the editor window open; only a full release closes and drops
        ' it.
        If TemporaryRelease = False Then
            If frmChorusOBJ Is Nothing = False Then
                frmChorusOBJ.Close()
                frmChorusOBJ = Nothing
            End If
        End If
        Return True
    End Function

#End Region

#Region "PROGRAM INTERFACE"

    Private CurProgramIndex As Integer = 0

    Private ProgramNames As String() = New String() {"Default"}

    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Me.Info.numPrograms
        End Get

    End Property

    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        CurProgramIndex = Index

        Me.UpdateControls()

    End Sub
    Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Integer
        Get
            Program_CurrentProgramIndex = CurProgramIndex
        End Get
    End Property

    Public Overrides ReadOnly Property Program_TotalParams() As Integer
        Get
            Program_TotalParams = Me.Info.numParams
        End Get
    End Property

    '--------- Parameters
    Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
        Get
            Return ParamValues(Index)
        End Get
    End Property


#Region "UTIL"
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
    ''' The value is stored as given, in normalized form; Program_SetDeNormalizedParameter is the
    ''' entry point that takes real units.
    ''' </summary>
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)

        ParamValues(Index) = CSng(Param)

        ParamChanged(Index, CSng(Param))

        Me.UpdateControls()

        Exit Sub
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
        Return True

    End Function

    Public Overrides Sub Program_EndSetProgram()
        Me.UpdateControls()
    End Sub

#End Region

#End Region

#Region "CONTROL INTERFACE"

    Private Sub UpdateControls()
        ' Without an editor nobody listens for the event, so raising it is skipped.
        If Me.Info.HasEditor = False Then Exit Sub

        RaiseEvent evUpdateControls()
    End Sub


    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        ' Converts a value in real units to normalized form with the range at the same index; for
        ' example, the default of 1.5 for the rate is scaled between 0.1 and 4.
        Me.Program_SetParameter(Index, FxUtil.Functions.NormalizeValue(CSng(Param), MinValues(Index), MaxValues(Index)))
    End Sub
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return FxUtil.Functions.DeNormalizeValue(Me.Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property

#End Region

End Class
End Namespace
