' Implements an internal stereo effect that rebuilds left and right from their mid (L+R)/2 and
' side (L-R)/2 parts, scaling the side part by a factor derived from its single Removal parameter.
' It joins the engine through the VSTFx interface: the constructor describes two inputs, two
' outputs and one parameter, and the Program_* members read and write ParamValues. Init sizes the
' output buffer and may initialize the input chain. RequestData_Internal then pulls input and
' either passes it through on bypass or applies the mid/side mix. ShowEditor creates the editor
' lazily, and parameter or program changes raise evUpdateControls.
Imports System.IO
Namespace DrateRix
Public Class FxVoiceRemoval
    Inherits VSTFx

    ''' <summary>
    ''' Starting Removal value; RequestData_Internal turns it into a side factor of 0.4 × 2 + 1 =
    ''' 1.8.
    ''' </summary>
    Private Const Initial_Removal As Double = 0.4
    Private frmVoiceRemovalOBJ As frmVoiceRemoval
    Private running As Boolean

#Region "Parameters"
    Dim CurProgramIndex As Integer = 0
    Dim ParamNames() As String = {"Removal"}
    Dim ParamLabels() As String = {""}
    ''' <summary>
    ''' ParamValues(ParamNames.Count) has upper bound 1, so it holds two elements; index 0 holds
    ''' Removal.
    ''' </summary>
    Dim ParamValues(ParamNames.Count) As Single
    Dim ProgramNames() As String = {"Default"}
#End Region



    Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)
        EffectType = VSTFx.VST_FX_Type.Compressor
        wSampleRate = SampleRate
        InternalEffect = True
        Me.MidiClock = MidiClock
        ObjectID = AE.IDCounter
        Info = New VST_INFO_Class
        With Info
            .CanDO_midiProgramNames = False
            .CanDO_receiveVstEvents = False
            .CanDO_receiveVstMidiEvent = False
            .CanReplacingProcess = True


            .dllPath = "gf:Voice Removal" 'This path is used to recognize internal effects

            .effectName = "Voice Removal"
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
            .productName = "Contoso Voice Removal"
            .vendorName = "Contoso Audio"
            .usesProgramChunks = False


        End With
        DisplayName = Info.effectName

        ParamValues(0) = Initial_Removal
        UpdateParamsToEffectFormat()
    End Sub

    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As Form)
        Dim EditorJustOpen As Boolean = False
        ' The editor is built only on the first call; later calls just show it if it is hidden and
        ' bring it to the front.
        If wEditorForm Is Nothing Then
            frmVoiceRemovalOBJ = New frmVoiceRemoval
            WEditorForm = frmVoiceRemovalOBJ
            wEditorForm.VST = Me

            frmVoiceRemovalOBJ.VSTVoiceRemoval = Me
            wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False

            If Info.HasEditor Then
                'ALREADY ADDED WHEN OPENEDITOR IS CALLED
            Else
                'VSTEditor nn avra
                wEditorForm = New frmVSTHolder
                wEditorForm.VST = Me
                wEditorForm.CreateGUI(Me)
            End If
            If OwnerForm IsNot Nothing Then
                ' Centres the editor over OwnerForm: the owner's left edge plus half the width
                ' difference, and likewise for the top.
                wEditorForm.Left = OwnerForm.Left + ((OwnerForm.Width / 2) - (wEditorForm.Width / 2))
                wEditorForm.Top = OwnerForm.Top + ((OwnerForm.Height / 2) - (wEditorForm.Height / 2))
            End If
            wEditorForm.Text = DisplayName
            If Bypass Then wEditorForm.btnBypass.Checked = True
            EditorJustOpen = True


        End If

        If wEditorForm.Visible = False Then
            If Owner IsNot Nothing Then
                wEditorForm.Show(Owner)
            Else
                wEditorForm.Show()
            End If
        End If
        wEditorForm.BringToFront()
        ' Pushes the current parameter values to a freshly created form through evUpdateControls.
        If EditorJustOpen Then UpdateControls()

    End Sub
    Private Sub ParamChanged(Index As Integer, wParam As Single)
        UpdateParamsToEffectFormat()
    End Sub
    Private Sub UpdateParamsToEffectFormat()
    End Sub
    Protected Overrides Function RequestData_Internal(SampleNumber As Long, RequestedSamples As Integer) As AudioEngine.DataFlow_ParentClass.RequestDataResult
        'NOTE:  RequestSamplesCount*2 is because samples buffer includes both left and right channels
        Dim len As Integer
        ' In RequestData mode the input is pulled first; any non-Valid result returns False and
        ' leaves Buffer as it was.
        If workMode = workMode_Enum.RequestData Then
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then Return RequestDataResult.[False]
        End If

        If wByPass Then
            ' Bypass copies both planar channel blocks, RequestedSamples × TotalChannels elements,
            ' unchanged.
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * Me.TotalChannels)
            Return RequestDataResult.Valid
        End If
        len = RequestedSamples - 1
       
        ' A parameter of 0 gives a factor of 1, which reproduces L and R exactly; 0.4 gives 1.8
        ' and 1 gives 3.
        Dim removal As Single = ParamValues(0) * 2 + 1

        With InputObj

            Dim SamplePosition As Integer
            Dim RX, LX, SideSignal, MidSignal As Single
            For SamplePosition = 0 To len
                ' Input is planar: left at SamplePosition, right RequestedSamples further on.
                LX = .Buffer(SamplePosition)
                RX = .Buffer(SamplePosition + RequestedSamples)

                MidSignal = (LX + RX) / 2.0
                SideSignal = (LX - RX) / 2.0 'Remove the center

                ' Example with factor 1.8: L 0.6 and R 0.2 give mid 0.4 and side 0.2, so the
                ' outputs become 0.4 + 0.36 = 0.76 and 0.4 − 0.36 = 0.04.
                Buffer(SamplePosition) = MidSignal + SideSignal * removal
                Buffer(SamplePosition + RequestedSamples) = MidSignal - SideSignal * removal
            Next
        End With

        Return RequestDataResult.Valid
    End Function

    Public Overrides Function LoadVST(dllPath As String) As Boolean
        Return True
    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate
        ' Room for numOutputs planar blocks, never fewer than two; ReDim adds one spare element
        ' through its upper bound.
        Dim BuffSize As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then BuffSize = BufferSize_Samples * 2
        ReDim Buffer(BuffSize)


        ' The input chain is initialized only in RequestData mode and only when the caller or
        ' InitializeInputs asks for it. A failure stops Init with ErrorString set.
        If workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj Or InitializeInputs) Then
            If Not InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
                ErrorString = "Error starting InputObj"
                Return False
            End If
        End If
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
    ''' <summary>
    ''' Only a permanent release closes the editor; Return Nothing yields False in either case.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If TemporaryRelease = False Then
            If frmVoiceRemovalOBJ IsNot Nothing Then
                frmVoiceRemovalOBJ.Close()
                frmVoiceRemovalOBJ = Nothing
            End If
        End If
        Return Nothing
    End Function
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
    ''' The index is stored unchecked; the name getters later use it to index ProgramNames, which
    ''' holds one entry.
    ''' </summary>
    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        Me.CurProgramIndex = Index
        UpdateControls()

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
            Return ProgramNames(Me.CurProgramIndex)
        End Get
    End Property

    ''' <summary>
    ''' The Double is narrowed to Single when stored, and then the editor is refreshed.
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

    ''' <summary>
    ''' No formatted display text is given for any parameter.
    ''' </summary>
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
    ''' Without an editor, no event is raised.
    ''' </summary>
    Private Sub UpdateControls()
        If Not Me.Info.HasEditor Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub
End Class


End Namespace
