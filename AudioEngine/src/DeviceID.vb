Imports AudioEngine.ASIO

''' <summary>
''' Shallow copy: reference fields and the GCHandle value stay shared with the original.
''' </summary>
Public Class DeviceID
    Implements ICloneable

    ''' <summary>
    ''' Shared by all instances; each constructor or Clone call takes the next value, so IDs start
    ''' at 1.
    ''' </summary>
    Private Shared IDCounter As Integer = 1

    Public ID As Integer
    Public Name As String
    Public isInput As Boolean

    '*****************************
    'WDM DEVICE
    '*****************************
    'wave device index
    Public WDM_DeviceIndex As Integer
    Public WDM_LastSampleN As Long
    Public WDM_ChannelNumber As Integer '(Always 2)

    'PLAYBACK 16bit Int
    Public WDM_BufferArrayINT16() As Int16

    'PLAYBACK 32bit float
    Public WDM_BufferArrayFLOAT() As Single

    'Gc Handle (used for both input and output)
    Public WDM_GCHandle As Runtime.InteropServices.GCHandle

    'Input OBJ
    Public WDM_RecordHandle As Integer
    Public WDM_RecordLatencyMS As Integer


    '*****************************
    'ASIO DEVICE
    '*****************************
    Public ASIO_ChannelNumber As Integer
    Public ASIO_Group As Integer
    Public ASIO_SampleType As ASIOSampleType
    ''' <summary>
    ''' Indexes 0 and 1 hold the two halves ASIO alternates between on each buffer switch.
    ''' </summary>
    Public ASIO_Buffer(1) As IntPtr         '"Output devices: Supply the destination buffers for the output data.That is, write your output signal to these buffers."
    Public AsioInputOBJ As ASIOReferenceCounter
    Public AsioOutputOBJ As ASIOReferenceCounter

    '**************************************
    'INITIALIZED BY AudioDevice.Initialize  
    '**************************************
    Public Initialized As Boolean

    Public Sub New()
        ID = IDCounter
        IDCounter += 1
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim newobj As DeviceID = CType(Me.MemberwiseClone(), DeviceID)
        ' A new array so the clone's buffer pointers can be replaced without touching the
        ' original; the pointers still address the same memory.
        newobj.ASIO_Buffer = New IntPtr(1) {}
        newobj.ASIO_Buffer(0) = Me.ASIO_Buffer(0)
        newobj.ASIO_Buffer(1) = Me.ASIO_Buffer(1)
        ' The clone gets its own ID rather than the original's.
        newobj.ID = IDCounter
        IDCounter += 1
        Return newobj
    End Function

End Class
