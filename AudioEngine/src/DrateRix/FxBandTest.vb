' Implements an internal analysis effect that passes audio through unchanged while it measures the
' energy in a bank of narrow band-pass filters. Init builds 61 filters, one per MIDI note from 40
' to 100, and must run before RequestData_Internal, which uses the Bands list that Init creates.
' For each block of at least ScanAvgSamples samples, the block is copied into every band's buffer,
' filtered and averaged, and the per-band results are published through BandLevelsUpdated. The
' parameter and program members follow the VSTFx contract and reach the editor form only through
' evUpdateControls.
Imports AudioEngine.FxUtil

Namespace DrateRix
Public Class FxBandTest
  Inherits VSTFx

  ''' <summary>
  ''' Typed reference to the same form held in wEditorForm; Free uses it to close the editor.
  ''' </summary>
  Dim frmBandTestObj As AudioEngine.frmBandTest

  Private running As Boolean


  ''' <summary>
  ''' Number of Buffer elements scanned per block; blocks with fewer requested samples skip
  ''' analysis, and the same count is copied into each band buffer.
  ''' </summary>
  Public ScanAvgSamples As Integer = 512

  Private WindowFixedSize As Integer
  ''' <summary>
  ''' Replaced with a new list on each loud block, so a list already handed to BandLevelsUpdated
  ''' handlers is not changed afterwards.
  ''' </summary>
  Private BandLevels As List(Of BandLevelClass)
  Private Bands As List(Of BandBufferClass)

#Region " Public Events "
  Event BandLevelsUpdated(NewLevels As List(Of BandLevelClass))
#End Region
#Region " Public Events "
  Event FXStart()
  Event FXStop()
#End Region

#Region " Program Parameters "
  Private CurProgramIndex As Integer = 0
  Private ParamNames() As String = {"Q"}
  Private ParamLabels() As String = {""}
  ''' <summary>
  ''' ParamNames.Count is 1, so this upper bound gives two elements, and only index 0 is named.
  ''' </summary>
  Private ParamValues(ParamNames.Count) As Single
  Private ProgramNames() As String = {"Default"}

  ''' <summary>
  ''' Real-value range of the Q parameter, used by the denormalized setter and getter below.
  ''' </summary>
  Public Shared MinValues() As Single = {0.5F}
  Public Shared MaxValues() As Single = {100000}
#End Region

#Region " Constructor - Destructor "
  Public Sub New(ByVal SampleRate As Integer, MidiClock As MidiClock)
    MyBase.New(SampleRate, MidiClock)
    EffectType = VST_FX_Type.Distortion 'Only used for Routing matrix names
    wSampleRate = SampleRate
    InternalEffect = True
    Me.MidiClock = MidiClock
    ObjectID = AE.IDCounter
    Info = New VST_INFO_Class

    Info.CanDO_midiProgramNames = False
    Info.CanDO_receiveVstEvents = False
    Info.CanDO_receiveVstMidiEvent = False
    Info.CanReplacingProcess = True

    Info.dllPath = "gf:BandTest"
    Info.effectName = "BandTest"
    Info.effectVersion = 1
    Info.effectWrittenForVstVersion = 2400 'Max vst version supported. (2400 = 2.4)
    Info.HasEditor = True
    Info.editorWidth = 310
    Info.editorHeight = 80

    Info.HasTail = True
    Info.isInstrument = False
    Info.numInputs = 1
    Info.numOutputs = 1
    Info.numParams = ParamNames.Count
    Info.numPrograms = 0
    Info.productName = "Contoso BandTest"
    Info.vendorName = "Contoso Audio"
    Info.usesProgramChunks = False

    DisplayName = Info.effectName
  End Sub
#End Region

#Region " Editor Code "
  Public Overrides Sub ShowEditor(Owner As System.Windows.Forms.IWin32Window, OwnerForm As System.Windows.Forms.Form)
    If DisplayName = "" Then
    End If

    Dim NewInstance As Boolean = False

    ' The form is created once and reused, so later calls only show it and bring it to the front.
    If wEditorForm Is Nothing Then
      frmBandTestObj = New frmBandTest
      wEditorForm = frmBandTestObj
      wEditorForm.VST = Me
      frmBandTestObj.VSTBandTest = Me

      wEditorForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
      wEditorForm.MaximizeBox = False

      ' The constructor sets HasEditor to True, so the custom form is kept; the other branch would
      ' replace it with a generic parameter form.
      If Info.HasEditor Then
      Else
        wEditorForm = New frmVSTHolder 'Will take care of creating GUI controls and updating 
        wEditorForm.VST = Me
        wEditorForm.CreateGUI(Me)
      End If

      If OwnerForm IsNot Nothing Then
        ' Centres the editor over the owner: with the owner's Left at 100 and Width at 800, and an
        ' editor Width of 310, Left becomes 100 + 400 - 155 = 345.
        wEditorForm.Left = CInt(OwnerForm.Left + OwnerForm.Width / 2 - wEditorForm.Width / 2)
        wEditorForm.Top = CInt(OwnerForm.Top + OwnerForm.Height / 2 - wEditorForm.Height / 2)
      End If
      wEditorForm.Text = Me.DisplayName
      If Me.Bypass Then wEditorForm.btnBypass.Checked = True
      NewInstance = True
    End If

    If wEditorForm.Visible = False Then
      If Owner IsNot Nothing Then
        wEditorForm.Show(Owner)
      Else
        wEditorForm.Show()
      End If
    End If
    wEditorForm.BringToFront()

    ' Pushes the current parameter values into a freshly built form; a reused form keeps the state
    ' it already shows.
    If NewInstance = True Then UpdateControls()
  End Sub

#Region " Program - Parameter Change detect "
  Private Sub ParamChanged(Index As Integer, newValue As Single)
    UpdateParamsToEffectFormat()
  End Sub

  Private Sub UpdateParamsToEffectFormat()

    SyncLock SyncLockOBJ

    End SyncLock
  End Sub
#End Region
#End Region

#Region " Real Time Code "
  Protected Overrides Function RequestData_Internal(SampleNumber As Long, RequestedSamples As Integer) As AudioEngine.DataFlow_ParentClass.RequestDataResult
    ' In RequestData mode this effect pulls its own input; otherwise InputObj.Buffer must already
    ' hold the block.
    If workMode = workMode_Enum.RequestData Then
      If InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then
        Return RequestDataResult.[False]
      End If
    End If

    ' The output is always a plain copy of the input, because the analysis below reads Buffer but
    ' never writes to it.
    Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)

    ' Bypass returns before the analysis, so no BandLevelsUpdated event is raised.
    If wByPass Then Return RequestDataResult.Valid

    If RequestedSamples < ScanAvgSamples Then Return RequestDataResult.Valid

    With InputObj
      Dim PeakSampleI As Integer
      Dim AvgLevel As Double = GetBufferAvgLevel(Buffer, 0, ScanAvgSamples - 1, PeakSampleI)
      ' A threshold of -40 dB means AvgLevel above 0.01, and silence gives Log10(0) = negative
      ' infinity, which fails the test. On a quiet block BandLevels keeps its previous list
      ' (Nothing before the first loud block), and that list is what the event below sends.
      If 20 * Math.Log10(AvgLevel) > -40 Then
        'First Pass - Get levels and generate frequency response
        BandLevels = New List(Of BandLevelClass)(Bands.Count + 5)
        ' Tracks the loudest band of this block; the values stay local to the loop.
        Dim BandMaxLevel As Double = 0
        Dim BandMaxFreq As Double = 0

        For i = 0 To Bands.Count - 1
          Dim band As BandBufferClass = Bands.Item(i)
          Dim Level As Double
          With band

            ' Only the first ScanAvgSamples elements are overwritten, yet the filter runs over the
            ' whole band buffer, and its memories carry over between blocks because Init is not
            ' repeated.
            Array.Copy(Buffer, .Buffer, ScanAvgSamples)
            .BandPassOBJ.ProcessBuffer(.Buffer)
            ' PeakSampleI is overwritten here with the peak index inside the filtered band buffer.
            Level = GetBufferAvgLevel(band.Buffer, 0, ScanAvgSamples - 1, PeakSampleI)
          End With


          BandLevels.Add(New BandLevelClass(i, Level))
          BandLevels.Last.Info_BandFreq = Bands(i).CenterFreq
          BandLevels.Last.PeakSampleI = PeakSampleI

          ' The strict comparison keeps the lower-frequency band on a tie, since the bands rise in
          ' frequency.
          If Level > BandMaxLevel Then
            BandMaxFreq = band.CenterFreq
            BandMaxLevel = Level
          End If
        Next
      End If

    End With

    RaiseEvent BandLevelsUpdated(BandLevels)

    Return RequestDataResult.Valid
  End Function

  ''' <summary>
  ''' Averages the absolute values of every second element from StartI to EndI inclusive and reports
  ''' the index of the largest one; the range 0 to 511 reads 256 elements (0, 2, ..., 510). PeakI
  ''' stays -1 if every value read is zero, and an empty range leaves Count at 0, so the Double
  ''' division yields NaN.
  ''' </summary>
  Private Function GetBufferAvgLevel(ByRef Buffer() As Single, StartI As Integer, EndI As Integer, ByRef PeakI As Integer) As Double
    Dim Sum As Double, Count As Integer
    Dim AbsValue As Single, PeakValue As Double
    PeakI = -1
    Sum = 0
    For i = StartI To EndI Step 2
      AbsValue = Math.Abs(Buffer(i))
      If AbsValue > PeakValue Then
        PeakValue = AbsValue
        PeakI = i
      End If
      Sum += AbsValue
      Count += 1
    Next

    Return Sum / Count
  End Function
#End Region

#Region " Init / Free Code "
  Public Overrides Function LoadVST(dllPath As String) As Boolean
    Return True
  End Function

  Public Overrides Function Init(StartSampleN As Long, BufferSize_Samples As Integer, EngineSampleRate As Integer, InitNextChildObj As Boolean) As Boolean
    wBufferSize = BufferSize_Samples
    wSampleRate = EngineSampleRate

    ' numOutputs is 1, so the next line sizes the buffer for two channels: a 512-sample block
    ' gives 1024, and ReDim with that upper bound makes 1025 elements.
    Dim TotalSamples As Integer = BufferSize_Samples * Info.numOutputs
    If Info.numOutputs < 2 Then TotalSamples = BufferSize_Samples * 2

    ReDim Buffer(TotalSamples)

    ' The input chain is initialised only in RequestData mode and only when asked to, and a
    ' failure there aborts Init with ErrorString set.
    If workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj Or InitializeInputs) AndAlso _
      Not InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
      ErrorString = "Error starting InputObj"
      Return False
    End If

    UpdateParamsToEffectFormat()
    ' With a 44100 Hz rate this is 1102.5, which CInt rounds to the even value 1102.
    WindowFixedSize = CInt(AE.SampleRate / 40)


    Dim BandBufferSize As Integer = BufferSize_Samples

    Dim LastBufferIndex As Integer = Buffer.Length - 1


    Bands = New List(Of BandBufferClass)(60)


    ' Every filter gets this fixed Q rather than the value of the Q parameter.
    Dim CurQ As Double = 100
    ' Covers 61 notes, from about 82.4 Hz (note 40) to about 2637.0 Hz (note 100), each rounded to
    ' one decimal.
    For CurNote = 40 To 100
      Bands.Add(New BandBufferClass(BandBufferSize, Math.Round(util_Get_MidiNoteFreq440(CurNote), 1)))
      With Bands.Last
        .BandPassOBJ.Q = CurQ
        .BandPassOBJ.Freq = .CenterFreq
        ' Init computes the coefficients from Q, Freq and AE.SampleRate, so Q and Freq must be set
        ' before it runs.
        .BandPassOBJ.Init()
      End With
    Next


    Return True
  End Function

  Public Shared Function util_Get_MidiNoteFreq440(NoteN As Integer) As Double
    ' Equal-tempered pitch with note 69 at 440 Hz, where every 12 notes doubles the frequency;
    ' note 81, for example, gives 440 * 2 = 880 Hz.
    Return 440 * 2 ^ ((NoteN - 69) / 12)
  End Function

  Public Overrides Function Start() As Boolean
    RaiseEvent FXStart()
    running = True
    Return True
  End Function

  Public Overrides Function [Stop]() As Boolean
    RaiseEvent FXStop()
    running = False

    Return True
  End Function

  Public Overrides Function Free(TemporaryRelease As Boolean) As Boolean
    ' A temporary release leaves the editor open.
    If TemporaryRelease = False Then
      'Close editor if still opened.
      If frmBandTestObj IsNot Nothing Then
        frmBandTestObj.Close()
        frmBandTestObj = Nothing
      End If

    End If

    Return True
  End Function
#End Region

#Region " Program and Parameter related code "

  Public Overrides ReadOnly Property Program_Count As Integer
    Get
      ' numPrograms is 0, even though ProgramNames holds one entry.
      Return Info.numPrograms
    End Get
  End Property

  Public Overrides Sub Program_SetProgram(Index As Integer)
    CurProgramIndex = Index
    UpdateControls()
  End Sub

  Public Overrides ReadOnly Property Program_CurrentProgramIndex As Integer
    Get
      Return CurProgramIndex
    End Get
  End Property


  Public Overrides ReadOnly Property Program_TotalParams As Integer
    Get
      Return Info.numParams
    End Get
  End Property

  Default Public Overrides ReadOnly Property Program_GetParamValue(Index As Integer) As Single
    Get
      Return ParamValues(Index)
    End Get
  End Property


  Public Overrides ReadOnly Property Program_GetProgramName(Index As Integer) As String
    Get
      Return ProgramNames(Index)
    End Get
  End Property

  Public Overrides ReadOnly Property Program_GetCurrentProgramName As String
    Get
      Return ProgramNames(CurProgramIndex)
    End Get
  End Property

  Public Overrides Sub Program_SetParameter(Index As Integer, Param As Double)

    ' Stores the normalized value, then notifies ParamChanged and refreshes any open editor.
    ParamValues(Index) = CSng(Param)
    ParamChanged(Index, CSng(Param))

    UpdateControls()
  End Sub

  Public Overrides ReadOnly Property Program_GetParamName(Index As Integer) As String
    Get
      Return ParamNames(Index)
    End Get
  End Property

  Public Overrides ReadOnly Property Program_GetParamLabel(Index As Integer) As String
    Get
      Return ParamLabels(Index)
    End Get
  End Property

  Public Overrides ReadOnly Property Program_GetParamDisplay(Index As Integer) As String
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

  Public Event evUpdateControls()

  Private Sub UpdateControls()
    ' Forms subscribe to evUpdateControls, so nothing is raised when the effect has no editor.
    If Info.HasEditor = False Then Exit Sub

    RaiseEvent evUpdateControls()
  End Sub

  Public Sub Program_SetDeNormalizedParameter(Index As Integer, Param As Double)
    ' Maps a real value within the MinValues/MaxValues range for Index into the normalized value
    ' stored in ParamValues; the getter below reverses the mapping.
    Program_SetParameter(Index, NormalizeValue(CSng(Param), MinValues(Index), MaxValues(Index)))
  End Sub

  Public ReadOnly Property Program_GetDeNormalizedParamValue(Index As Integer) As Single
    Get
      Return DeNormalizeValue(Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
    End Get
  End Property
#End Region


#Region " Classes "
  ''' <summary>
  ''' One analysis band: a scratch buffer of BufferSize samples, its centre frequency, and a filter
  ''' of its own whose state persists across blocks.
  ''' </summary>
  Private Class BandBufferClass
    Public Buffer() As Single
    Public Length As Integer
    Public CenterFreq As Double
    Public BandPassOBJ As New BandPassClass

    ''' <summary>
    ''' This overload leaves CenterFreq at 0.
    ''' </summary>
    Public Sub New(BufferSize As Integer)
      ReDim Buffer(BufferSize - 1)
      Length = BufferSize
    End Sub
    Public Sub New(BufferSize As Integer, CenterFreq As Double)
      ReDim Buffer(BufferSize - 1)
      Length = BufferSize
      Me.CenterFreq = CenterFreq
    End Sub
    Public Sub New()
    End Sub

  End Class

  Public Class BandLevelClass
    Implements IComparable(Of BandLevelClass)

    Public BandNumber As Integer
    Public Level As Double
    Public PeakSampleI As Integer

    Public Info_BandFreq As Double

    ''' <summary>
    ''' Reversed order: a higher Level compares as smaller, so sorting a list of these puts the
    ''' loudest band first.
    ''' </summary>
    Public Function CompareTo(other As BandLevelClass) As Integer Implements IComparable(Of BandLevelClass).CompareTo
      If Level < other.Level Then Return 1
      If Level > other.Level Then Return -1
      Return 0
    End Function

    Public Sub New()
    End Sub
    Public Sub New(BandNumber As Integer, Level As Double)
      Me.BandNumber = BandNumber
      Me.Level = Level
    End Sub
  End Class

  Private Class BandPassClass
    Public Q As Double
    Public Freq As Double

    ' filter memories
    Dim A, c, s, alpha As Double
    Dim b0, b1, b2 As Double
    Dim a0, a1, a2 As Double
    Dim xmem1, xmem2 As Double
    Dim ymem1, ymem2 As Double

    Public Sub New()
    End Sub

    Public Sub Init()
      ' At 44100 Hz with Freq 440 and Q 100, w0 is about 0.0627 and alpha about 0.0627 / 200 =
      ' 0.000313, which gives a passband roughly Freq / Q = 4.4 Hz wide.
      Dim w0 As Double = 2 * Math.PI * Freq / AE.SampleRate
      c = Math.Cos(w0)
      s = Math.Sin(w0)
      alpha = Math.Sin(w0) / (2 * Q)

      b0 = alpha
      b1 = 0
      b2 = -alpha
      a0 = 1 + alpha
      a1 = -2 * Math.Cos(w0)
      a2 = 1 - alpha

      ' Dividing everything by a0 lets the difference equation drop the a0 term.
      b0 = b0 / a0
      b1 = b1 / a0
      b2 = b2 / a0
      a1 = a1 / a0
      a2 = a2 / a0

      ' clear out the filter memories
      xmem1 = 0
      xmem2 = 0
      ymem1 = 0
      xmem2 = 0
    End Sub

    Public Sub ProcessBuffer(buffer() As Single)
      Dim bufferLength As Integer = buffer.Count


      Dim tmp As Double
      Dim i As Integer


      For i = 0 To bufferLength - 1
        ' b1 is zero for this filter, so the input term from xmem1 always contributes nothing.
        tmp = b0 * buffer(i) + b1 * xmem1 + b2 * xmem2 - a1 * ymem1 - a2 * ymem2

        xmem2 = xmem1
        xmem1 = buffer(i)
        ymem2 = ymem1
        ymem1 = tmp

        ' Filters the buffer in place, so the caller's data is replaced by the band-passed signal.
        buffer(i) = CSng(tmp)
      Next

    End Sub
  End Class
#End Region

End Class
End Namespace
