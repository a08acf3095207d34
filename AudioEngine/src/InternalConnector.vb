' Passes one input of the same format through while applying mute, trim and pan as per-sample
' gains. The Pan and Trim setters turn dB values from dB_Functions into linear factors. During a
' request, TrimAuto and PanAuto are built as a starting gain followed by per-sample increments,
' and automation objects may replace either array. The increments are then accumulated while mono
' or stereo output is written into Buffer as separate channel blocks. Init must run before any
' request: it initialises the automation objects, sizes the work arrays and Buffer, and throws if
' the input's data mode, sample format or rate differ.
Option Strict On
Option Explicit On
Option Infer On

Public Class InternalConnector
    Inherits DataFlow_ParentClass


    '*****************************************************
    'SETUP
    '*****************************************************
    'Object to process
    Public InputObj As DataFlow_ParentClass
    'Automation objects for this channel
    Public AutomationObjs As New List(Of AutomationClass)
    'Pan
    Private TrimAttenuationF As Double
    Private PanAttenuationLeftF As Double
    Private PanAttenuationRightF As Double
    Private curPanValue As Double
    ''' <summary>
    ''' The setter gets per-side attenuation in dB, negates it and converts it with 2^(dB/6). Pan 0
    ''' gives 0 dB on each side, so both gains are 1. Pan -1 gives left 2^(3/6) ≈ 1.414 and right
    ''' 2^(-200/6), which is almost zero.
    ''' </summary>
    Public Property Pan() As Double
        Get
            Return curPanValue
        End Get
        Set(ByVal value As Double)
            curPanValue = value

            dB_Functions.Get_dBAttenuation_From_Pan(value, PanAttenuationLeftF, PanAttenuationRightF)

            PanAttenuationLeftF = dB_Functions.Get_Factor_from_dB(-PanAttenuationLeftF)
            PanAttenuationRightF = dB_Functions.Get_Factor_from_dB(-PanAttenuationRightF)

        End Set
    End Property
    'Trim attenuation
    Public Property Trim() As Double
        Get
            ' Reads the gain back as log2(factor)·6. A factor of 1 reads 0, and a factor of 0
            ' reads -200.
            Return dB_Functions.Get_dB_from_Factor(TrimAttenuationF)
        End Get
        Set(ByVal value As Double)
            ' The scale is 6 dB per doubling: 6 gives factor 2 and -6 gives 0.5.
            TrimAttenuationF = dB_Functions.Get_Factor_from_dB(value)
        End Set
    End Property

    'Mute
    Public Muted As Boolean

    '*****************************************************
    'PROCESS VARIABLES
    '*****************************************************
    Private TrimAuto() As Double
    Private PanAuto() As Double

    ''' <summary>
    ''' Monitor.Enter must be matched by UnlockChannel on the same thread, because Monitor.Exit
    ''' throws when the calling thread does not hold SyncLockOBJ.
    ''' </summary>
    Public Sub LockChannel()
        Threading.Monitor.Enter(SyncLockOBJ)
    End Sub

    Public Sub UnlockChannel()
        Threading.Monitor.Exit(SyncLockOBJ)
    End Sub

    '*****************************************************
    'MAIN FUNCTIONS
    '*****************************************************
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult


        'MUTED: OUTPUT SILENCE
        If Muted Then
            ' When muted, Buffer is cleared and the position is marked as served without calling
            ' InputObj, so the input is not asked for muted blocks.
            Array.Clear(Buffer, 0, Buffer.Count)
            LastRequestedSample = SampleNumber
            Return RequestDataResult.Valid
        End If


        '*************************************
        'REQUEST AUDIO DATA
        '*************************************
        Dim retV As RequestDataResult = InputObj.RequestData(SampleNumber, RequestedSamples)
        If retV = RequestDataResult.Valid Then
            'Update Callback count
            LastRequestedSample = SampleNumber
        Else
            ' On failure, the method returns before Buffer or the automation arrays are touched.
            Return retV
        End If

        Dim LeftA, RightA As Double

        '*************************************
        'CLEAR GLOBAL AUTOMATION COUNTERS 
        '*************************************

        'COPY EMPTY VALUES VALUES TO AUTOMATION 
        System.Buffer.BlockCopy(AutomationClass.EmptyValueArray, 0, TrimAuto, 0, RequestedSamples * DoubleSize)
        ' Index 0 carries the starting trim gain and later indices are per-sample increments.
        ' BlockCopy counts bytes, which is why the length is multiplied by DoubleSize.
        TrimAuto(0) = TrimAttenuationF
        'PAN automation 
        If TotalChannels > 1 Then
            ' Array.Copy counts elements. PanAuto holds a left block at 0 and a right block at
            ' RequestedSamples, each with its start gain at the head.
            Array.Copy(AutomationClass.EmptyValueArray, PanAuto, RequestedSamples * 2)
            PanAuto(0) = PanAttenuationLeftF
            PanAuto(RequestedSamples) = PanAttenuationRightF
        End If

        '*************************************
        'APPLY AUTOMATION
        '*************************************
        For Each auto As AutomationClass In AutomationObjs
            ' A matching automation replaces the whole array with its Runtime_AddValues, and if
            ' several match, the last one in the list wins. Arrays are references, so the zeroing
            ' of index 0 below and the next block's copies write into that automation's array.
            If (auto.AutomationType = AutomationClass.AutomationType_ENUM.Pan) Or (auto.AutomationType = AutomationClass.AutomationType_ENUM.SendPan) Then
                auto.GenerateAudioRuntimeValues(SampleNumber, RequestedSamples)
                PanAuto = auto.Runtime_AddValues
            ElseIf (auto.AutomationType = AutomationClass.AutomationType_ENUM.Trim) Or (auto.AutomationType = AutomationClass.AutomationType_ENUM.SendLevel) Then
                auto.GenerateAudioRuntimeValues(SampleNumber, RequestedSamples)
                TrimAuto = auto.Runtime_AddValues
            End If
        Next

        '*************************************
        'APPLY TRIM AND PAN AUTOMATION
        '*************************************
        Dim TrimFactor As Double
        Dim InBuffer() As Single = InputObj.Buffer


        '*************************************
        'MONO OR MORE THAN 2 CHANNELS
        '*************************************
        If TotalChannels = 1 Then
            ' step1 is the offset of the input's right block.
            Dim step1 As Integer = RequestedSamples
            TrimFactor = TrimAuto(0)
            ' Cleared after moving into TrimFactor so the loop's first addition does not count
            ' the start gain twice.
            TrimAuto(0) = 0

            ' Stereo input is summed into mono without halving; L 0.5 and R 0.5 at gain 1 give
            ' 1.0.
            If InputObj.TotalChannels = 2 Then
                For n As Integer = 0 To RequestedSamples - 1
                    'IF TRIM AUTOMATION PRESENT
                    TrimFactor += TrimAuto(n)
                    'AUDIO PROCESS STEREO TO MONO
                    Buffer(n) = CSng((InBuffer(n) + InBuffer(n + step1)) * TrimFactor)
                Next
            Else
                For n As Integer = 0 To RequestedSamples - 1
                    'IF TRIM AUTOMATION PRESENT
                    TrimFactor += TrimAuto(n)
                    'AUDIO PROCESS MONO TO MONO
                    Buffer(n) = CSng(InBuffer(n) * TrimFactor)
                Next
            End If

        ElseIf TotalChannels = 2 Then

            ' Setting step2 to 0 for a mono input makes both output channels read the same mono
            ' block.
            Dim step1 As Integer = RequestedSamples
            Dim step2 As Integer = RequestedSamples
            If InputObj.TotalChannels = 1 Then
                step2 = 0
            End If

            'IF TRIM AUTOMATION NOT PRESENT - APPLY TO FIRST ELEMENT
            TrimFactor = TrimAuto(0)
            ' The start gains are taken from the block heads, which are then zeroed so the first
            ' loop pass adds nothing extra. With Pan 0, Trim 0 and zero increments, every sample
            ' is multiplied by 1·1.
            LeftA = PanAuto(0)
            RightA = PanAuto(step1)
            TrimAuto(0) = 0
            PanAuto(0) = 0
            PanAuto(step1) = 0

            For n As Integer = 0 To RequestedSamples - 1
                'IF TRIM AUTOMATION PRESENT
                TrimFactor += TrimAuto(n)
                'IF PAN  AUTOMATION PRESENT
                LeftA += PanAuto(n)
                RightA += PanAuto(n + step1)
                'COPY L TO L
                Buffer(n) = CSng(InBuffer(n) * TrimFactor * LeftA)
                'COPY R TO R
                Buffer(n + step1) = CSng(InBuffer(n + step2) * TrimFactor * RightA)
            Next

        End If

        ' With TotalChannels other than 1 or 2, no branch writes to Buffer, so it keeps its
        ' previous contents.
        Return retV
    End Function

    '*****************************************************
    'INIT | INIT
    '*****************************************************
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        If InputObj IsNot Nothing Then

            For Each auto As AutomationClass In AutomationObjs
                auto.Init(StartSampleN)
            Next

            'INIT AUTOMATION PROCESS VARIABLES
            ReDim TrimAuto(BufferSize_Samples)
            ' ReDim bounds are upper indices, so TrimAuto has BufferSize+1 elements and PanAuto
            ' has BufferSize·TotalChannels+1. RequestData copies RequestedSamples·2 into PanAuto,
            ' so a request must not exceed the Init size.
            ReDim PanAuto(BufferSize_Samples * TotalChannels)

            'INIT CHILD OBJECT
            Dim initR As Boolean
            ' Unlike GeneralConnector, skipping the child's Init still goes on to size arrays and
            ' check the format.
            If InitializeInputs Or InitNextChildObj Then
                initR = InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj)
            Else
                initR = True
            End If


            With InputObj
                ' Bit depth and channel count are not compared here; only data mode, sample format
                ' and rate must match.
                If (.DataInfo.DataMode <> DataInfo.DataMode) OrElse _
                   (.DataInfo.SampleDataMode <> DataInfo.SampleDataMode) OrElse _
                   (.DataInfo.SampleRate <> DataInfo.SampleRate) Then
                    Throw New Exception("InternalConnector::Init" & vbNewLine _
                                        & "InternalConnector used to link channels with" _
                                        & "different data format")
                End If
            End With

            ' Buffer holds one block of BufferSize_Samples per channel.
            ReDim Buffer(BufferSize_Samples * TotalChannels - 1)
            ErrorString = InputObj.ErrorString
            Return initR

        Else
            Throw New Exception("InternalConnector::Init - Set InputOBJ")
        End If
    End Function

    Public Overrides Function Start() As Boolean
        If (InputObj IsNot Nothing) Then
            InputObj.Start()
        End If
        ' -1 never equals a real position, so the first request after Start is not treated as a
        ' repeat.
        LastRequestedSample = -1
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        ' With no input set, Stop and Free return the default False.
        If (InputObj IsNot Nothing) Then
            Return InputObj.Stop
        End If
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If (InputObj IsNot Nothing) Then
            Return InputObj.Free(TemporaryRelease)
        End If
    End Function

    '*****************************************************
    'CONSTRUCTOR
    '*****************************************************
    Public Sub New(ByVal SampleRate As Integer)
        wIsConnector = True
        ObjectID = AE.IDCounter

        DataInfo.BitsPerSamples = 32
        DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        DataInfo.SampleRate = SampleRate
        TotalChannels = 2

        ' Going through the setters makes both pan gains and the trim gain 1; left at their zero
        ' defaults, they would silence the channel.
        Pan = 0
        Trim = 0

    End Sub

    Public Sub New(ByVal SampleRate As Integer, ByVal InputObj As DataFlow_ParentClass)
        Me.New(SampleRate)
        Me.InputObj = InputObj
    End Sub

End Class
