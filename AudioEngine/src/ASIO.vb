Public Enum SampleDataMode_Enum
    SignedInteger
    [Float]
    UnsignedInteger
End Enum

Public Enum AudioChannelMode_Enum
    PlaybackOrRecording
    Idle
End Enum

Public Enum AudioDataFlow_ObjEnum
    StandardAudio
    HardwareInput
    AudioPreview
End Enum

Namespace ASIO
    ''' <summary>
    ''' Layouts follow the ASIO SDK C structures field for field, so order and widths must not
    ''' change. buffer1 and buffer2 are the driver's two alternating buffer halves.
    ''' </summary>
    Public Structure ASIOBufferInfo
        Public isInput As Int32
        Public channelNum As Int32
        Public buffer1 As IntPtr
        Public buffer2 As IntPtr
    End Structure

    ''' <summary>
    ''' One 64-bit count split in two: value = hi * 2^32 + low, so hi=1, low=5 is 4294967301
    ''' samples.
    ''' </summary>
    Public Structure ASIOSamples
        Public hi As UInt32 ' UInt32;
        Public low As UInt32 ' UInt32;			/* samples, unsigned 64 bit integer */
    End Structure

    Public Structure ASIOTime
        Public zreserved1 As Int32
        Public zreserved2 As Int32
        Public zreserved3 As Int32
        Public zreserved4 As Int32
        Public timeInfo As AsioTimeInfo
        Public timeCode As ASIOTimeCode
    End Structure

    Public Structure ASIOTimeStamp
        Public hi As UInt32 ' UInt32;
        Public low As UInt32 ' UInt32;			/* nanoseconds, unsigned 64 bit integer */
    End Structure

    Public Structure AsioTimeInfo
        Public speed As Double ' Double;				/* absolute speed (1. = nominal) */
        Public systemTime As ASIOTimeStamp ' ASIOTimeStamp;	/* system time related to samplePosition, in nanoseconds */
        ' // on mac, must be derived from Microseconds() (not UpTime()!)
        Public samplePosition As ASIOSamples ' ASIOSamples;
        Public sampleRate As Double ' Double;				/* current rate */
        Public flags As UInt32 ' UInt32;
        ''' <summary>
        ''' Three Int32 fields fill the 12 bytes of char reserved[12], keeping the structure size
        ''' matched.
        ''' </summary>
        Public zreserved1 As Int32 ' char reserved[12];
        Public zreserved2 As Int32
        Public zreserved3 As Int32
    End Structure
End Namespace
