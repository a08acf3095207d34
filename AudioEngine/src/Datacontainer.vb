Option Strict On
Imports System.Windows.Forms

''' <summary>
''' Base class for buffer allocation and central managing routines for all kind of Buffers like
''' Playback and Record buffers. The implementations coming from here are standard implementations
''' and should suite and work on most PC's. If this is not the case, you can always override the
''' routines needing extra support, like specific device support.
'''  ONLY Operation in sample resolution 32 Bits now!!!
''' </summary>
''' <remarks></remarks>
Public MustInherit Class DataFlow_ParentClass

    'Allocation of temporary buffer - this will be redirected to the sub classing functions to provide an easy to used call interface
    Public Buffer() As Single

    'This flag will be set on Start and reseted in stop
    Protected Started As Boolean

    'This variable saves the las requested sample from RequestData. When 
    ' playbacking the same sample again, simply return the already in buffer
    ' located samples instead of re-requesting
    Public LastRequestedSample As Long = 0

    ''' <summary>
    ''' Saves from which samplenumber to which samplenumber the buffer contains valid data
    ''' </summary>
    ''' <remarks></remarks>
    Public ValidData As Long


    ''' <summary>
    ''' This always has to be set to the real channel count that should be processed for this object
    ''' in its loop.
    ''' Here is only one exception: A MiddleOutputChannel does always have 2 channels, but its initialized by the underlining
    ''' Audio channel which has only a single buffer for all channels to come -> So set this Integer to the real data channel
    ''' count, which usually comes directly from a device or is set for the input channel. For output channels from the engine like
    ''' playback channels, its even easier for those -> just set the channel count which should be requested for the engine which
    ''' is usually more or less the output channel numer which comes from the device.
    ''' </summary>
    ''' <remarks></remarks>
    Public TotalChannels As Integer

    ' The detailed data info should be handled by the parent object in the RequestData routine by its own needs.
    ' Simply have a look at the current set parameters, compare and convert it to what you need by your own.
    Public DataInfo As DataInfo_Struct


#Region " Fields "

    Public ErrorString As String  'Can be set for any problems in the object, for checking errors if an Init() failed
    Public ObjectID As Long
    ''' <summary>
    ''' Valid is the only positive value. [False] (0) marks an error, and the negative values name
    ''' other conditions.
    ''' </summary>
    Enum RequestDataResult
        DataNotAvailable = -100
        EndReached = -3
        ChannelDisabled = -2
        StartNotCalled = -1
        [False] = 0   'False means error!
        Valid = 1
    End Enum

    Public ObjectType As AudioDataFlow_ObjEnum = AudioDataFlow_ObjEnum.StandardAudio

    ''' <summary>
    ''' If this is set to true, the object will call its child objects RequestData routine with
    ''' the same arguments as it gets by calling it self, otherwise it would (not should) call nothing or
    ''' read it's data from elsewhere.
    ''' Normally this should be kept to true for the OnCICPRequestData routine, which should be set to false
    ''' because a new JOB is submitted cause we got notified from a device driver directly. A job is
    ''' not what we want to handle it in this or any other way inside the routing routine!
    ''' </summary>
    ''' <remarks></remarks>
    Public InitializeInputs As Boolean = False

    Protected wIsConnector As Boolean
    ''' <summary>
    ''' Per-instance lock taken by RequestData, so calls into one object's RequestData_Internal run
    ''' one at a time. Separate instances do not block each other.
    ''' </summary>
    Protected SyncLockOBJ As New Object

    'Loopcall MODE
    ''' <summary>
    ''' If this flag is set to true, the object expects to be called once for each buffer.
    ''' When starting the object calls sons RequestData for the size previously been set (per default an equal size)
    ''' from inside the start routine, but only for the amount of one buffer size. All following calls to the
    ''' parent object's RequestData will return the current buffer contents if the requested amount of samples 
    ''' are within the buffer size. As soon as one more sample is requested than the buffer contains, it will 
    ''' automatically reload samples from the input children and get that data supplied until this
    ''' data is consumed itself and so on. So you MUST GUARENTEE that the parent's RequestData never will
    ''' request more than the buffer size at once!
    ''' Check the Mixer example for usage of Loopcall Mode.
    ''' </summary>
    ''' <remarks></remarks>
    Protected wLoopCallMode As Boolean
    ''' <summary>
    ''' Any assignment resets LoopCallCounter to 0, even one that repeats the current value.
    ''' </summary>
    Public Overridable Property LoopCallMode() As Boolean
        Get
            Return wLoopCallMode
        End Get
        Set(ByVal value As Boolean)
            wLoopCallMode = value
            LoopCallCounter = 0
        End Set
    End Property
    Protected LoopCallCounter As Integer 'how many loops did we performed?
    Protected LoopCallRequestedSamples As Integer   'How many samples did our parent request us? (and so how many should everyone of us give them?)

#End Region

    ''' <summary>
    ''' The core/main request data function for this channel. This will always return the selected sample (or maybe another
    ''' position, see SampleNumber description above)
    ''' This saved to a buffer. If requested again and still in buffer, no new data is requested but the buffer content is
    ''' returned directly. The buffer will be 4 times as big as the current buffer size in samples, cause most middle buffers only
    ''' has two channels, which normally equals a buffer size of 2x Coresample Buffersize and stores 4 times the current buffer size,
    ''' because for requesting a frame from the midbuffer, we need the current and next frame to be able to interpolate the CurrentPos
    ''' in Samples. So we need 2*2 =4 seperated buffers to put the data in and not allocate and release a new buffer every time.
    ''' The buffer allocated will be reused at any time the same MidBufferNumber to avoid memory fragmentation during runtime
    ''' OVERRIDE TO PROVIDE SAMPLE DATA!
    ''' </summary>
    ''' <param name="SampleNumber">Specify which sample position you request, normally normalized to the sample rate
    ''' of the AudioEngine</param>
    ''' <param name="RequestedSamples">How many samples in coresample SampleRate needed?</param>
    ''' <remarks></remarks>
    Protected MustOverride Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult

#Region " Lifetime / Control "


    ''' <summary>
    ''' Init and allocate all needed resources as well as calculating sample rate conversion factors, 
    ''' Buffer size and more. 
    ''' Gets called by the call chain from the engine normally, so no need to call by yourself.
    ''' </summary>
    ''' <param name="StartSampleN">The next playback sample, so maybe 0 if starting the first time or 
    ''' the next free unused SampleN in two buffer operation</param>
    ''' <param name="BufferSize_Samples">The current BufferSize</param>
    ''' <param name="EngineSampleRate">Not source sample rate but the resulting engine output SampleRate</param>
    ''' <param name="InitNextChildObj">This is mainly for the SampleRate converting object, which will be the child of any
    ''' CORE playback channel. Normally this would try to init the next child, but here in the pbc we do already read raw
    ''' audio data and therefor the soundconverter has to be the first and single child of the pbc itself. So it hasn't called it self
    ''' but as the converter is the main and only child of this pbc we have to pass his call to the next child that will be initialized
    ''' through this argument.</param>
    ''' <returns></returns>
    ''' <remarks>Do not call from outside the parent object</remarks>
    Public MustOverride Function Init(StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
    ''' <summary>
    ''' Start the object. 
    ''' LastRequestedSample = -1; Started = true.
    ''' Gets called by the call chain from the engine normally, so no need to call by yourself.
    ''' </summary>
    ''' <remarks>Do not call from outside the parent object</remarks>
    Public Overridable Function Start() As Boolean
        ' -1 can never equal a non-negative sample number. An override of Start should call
        ' MyBase.Start or set both fields itself.
        LastRequestedSample = -1
        Started = True
        Return True
    End Function

    ''' <summary>
    ''' Should stop any kind of operation and free the resources. 
    ''' Under normal circumstances only Started = false; if stop is called from outside (created the channel
    ''' by code) it should just call Me.Free(False);
    ''' Gets called by the call chain from the engine mostly automatically, so most times no need to call by yourself.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function [Stop]() As Boolean
        ' Only clears Started. Releasing buffers is left to Free.
        Started = False
        Return True
    End Function

    ''' <summary>
    ''' Should free all temporary resources like temp buffers but NOT any permanent buffers like maybe for saving the device driver!
    ''' Will be called when the audio properties should be changed and temporary buffer sizes like expected in/out will change.
    ''' Gets called by the call chain from the engine mostly automatically, so most times no need to call by yourself.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        'Lets do nothing here
        Return True 'Object freed!
    End Function

#End Region

    Public ReadOnly Property IsConnector As Boolean
        Get
            Return wIsConnector
        End Get
    End Property

    ''' <summary>
    ''' True for HardDisk_File (0) and HardwareInput (1), and false for SoftwareChannel (&amp;HA).
    ''' </summary>
    Public ReadOnly Property isInputChannel As Boolean
        Get
            Return DataInfo.Mode < 10
        End Get
    End Property


    ''' <summary>
    ''' This is the basic and also core function of every playback channel. This should always return a new appropriate buffer
    ''' address of the requested sample in the samplerate and resolution that our upper channel wants. This point is important '
    ''' because this never checks if a sample rate conversion would be needed, but always puts the data unmodified if possible.
    ''' So well behaved object won't need any conversion and this functions will just pass the requested sample data without conversion.
    ''' If SampleRateconversion is needed, it has to be done by a child object directly called through the CallChain. If we in
    ''' any known state already do have an input converter object created, we can call it directly! This is the exact reason why
    ''' none of the channels inherit from the converter and we do not directly convert like it was done before in older versions.
    ''' This lead to much more complicated common routings and handling, but handling of special subclassings of channel infrastructures
    ''' were easy as hell. Simply reassign what you need to be and thats it, no need to pay attention to certain sample format too much.
    ''' So no sample conversion, means if we want to output a wav file of any source sample rate we simply need to prepend a SampleRateConverter
    ''' channel instance on top of a .wav file writer instance manually, cause we simply decided to save direct what we are handed, no need
    ''' to a SamRateConv by default.
    ''' </summary>
    ''' <param name="SampleNumber">Specify which sample position you request, normally normalized to the sample rate
    ''' of the AudioEngine</param>
    ''' <param name="RequestedSamples">How many samples in coresample SampleRate needed?</param>
    ''' <remarks></remarks>
    Public Function RequestData(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        ' RequestData is not Overridable, so every subclass's RequestData_Internal runs under
        ' SyncLockOBJ. The lock is released on return or on an exception, and the same thread can
        ' re-enter it.
        SyncLock SyncLockOBJ
            Return RequestData_Internal(SampleNumber, RequestedSamples)
        End SyncLock

    End Function

End Class

''' <summary>
''' normally must be identical for two to be equal
''' </summary>
''' <remarks></remarks>
Public Structure DataInfo_Struct
    Public Mode As Channel_Mode_ENUM
    Public DataMode As DataMode_Enum
    Public SampleRate As Integer
    Public BitsPerSamples As Integer
    Public SampleDataMode As SampleDataMode_Enum

    ''' <summary>
    ''' Checks if two datadescriptors would produce an identical audiostream
    ''' </summary>
    Public Function SameFormat(ByVal other As DataInfo_Struct) As Boolean
        ' Mode is not compared, so a file channel and a hardware channel with matching data
        ' parameters count as the same format. Or evaluates all four comparisons.
        If Me.DataMode <> other.DataMode _
          Or Me.SampleRate <> other.SampleRate _
         Or Me.BitsPerSamples <> other.BitsPerSamples _
         Or Me.SampleDataMode <> other.SampleDataMode _
         Then Return False

        Return True
    End Function


    ''' <summary>
    ''' isInputChannel treats every value below 10 as an input, so a new input mode needs a value
    ''' below 10 and any other mode needs 10 or more.
    ''' </summary>
    Public Enum Channel_Mode_ENUM
        HardDisk_File = &H0
        HardwareInput = &H1
        SoftwareChannel = &HA
        ''' <summary>
        ''' The host's name for a device input, the source it records from.
        ''' </summary>
        Normal = HardwareInput
    End Enum
    Public Enum DataMode_Enum
        Interleave = &H0
        Separate = &H1
    End Enum

End Structure
