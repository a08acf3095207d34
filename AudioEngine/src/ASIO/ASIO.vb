' Wraps a native ASIO audio driver, reached as a COM object, so managed code can call its methods
' and receive its callbacks. ASIOInit creates the driver from its class id, InitDelegates turns
' the object's method table into typed delegates, and the driver's init runs before its name,
' version, channel counts and buffer limits are cached in private fields. Callers then set the
' four callback fields, call ASIOCreateBuffers, and use start, stop and the other public
' delegates, passing This as the object pointer. ASIOExit disposes the buffers, frees the callback
' record and releases the object. The structures mirror native records, so their field order and
' sizes must not change.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Runtime.InteropServices.Marshal

#Region "ASIO Module Declarations"

Namespace ASIO


#Region "Audio Stream I/O Vars"
    ''' <summary>
    ''' Field order and the 64-entry reserved array define the marshalled layout; call Init before
    ''' marshalling so future has exactly the 64 entries that SizeConst expects.
    ''' </summary>
    Public Structure ASIOTimeCode
        Public speed As Double ' speed relation (fraction of nominal speed) optional; set to 0. or 1. if not supported
        Public timeCodeSamples As ASIOSamples ' time in samples
        Public flags As UInt32
        <System.Runtime.InteropServices.MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> _
        Dim future() As Char
        Public Sub Init()
            ReDim future(63)
        End Sub
    End Structure

    ''' <summary>
    ''' Call Init before handing this to the driver so name holds the 32 characters SizeConst
    ''' declares; the driver fills the fields.
    ''' </summary>
    Public Structure ASIOClockSource
        Public index As Int32 ' as this index along with others is used in ASIOSetClockSource()
        Public associatedChannel As Int32 ' for instance, S/PDIF or AES/EBU
        Public associatedGroup As Int32 ' see ASIOSetClockSource ()
        Public isCurrentSource As Int32 ' A value of ASIOTrue will be returned
        <System.Runtime.InteropServices.MarshalAs(UnmanagedType.ByValArray, sizeconst:=32), VBFixedString(32)> _
        Public name As Char()

        Public Sub Init()
            ReDim name(31)
        End Sub
        ''' <summary>
        ''' Builds the name by appending every character whose code is above zero, so NUL padding is
        ''' dropped wherever it occurs; a buffer holding "Int" followed by 29 NULs yields "Int", and
        ''' an unsized name yields "".
        ''' </summary>
        Public ReadOnly Property NameStr() As String
            Get
                Dim a As Integer, r As String
                r = ""
                If Not name Is Nothing Then
                    For a = 0 To name.Count - 1
                        If Asc(name(a)) > 0 Then
                            r = r & name(a)
                        End If
                    Next
                End If

                Return r
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' The caller sets channel and isInput; the driver fills the remaining fields and the name.
    ''' </summary>
    Public Structure ASIOChannelInfo
        Public channel As Int32 ' on input, channel index
        Public isInput As Int32 ' on input
        Public isActive As Int32 ' on exit
        Public channelGroup As Int32 ' dto
        Public SampleType As ASIOSampleType
        <System.Runtime.InteropServices.MarshalAs(UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> _
        Public name As Char()
        Public Sub Init()
            ReDim name(31)
        End Sub
        ''' <summary>
        ''' Same NUL-skipping as ASIOClockSource.NameStr: characters with code 0 are left out, and
        ''' an unsized name gives "".
        ''' </summary>
        Public ReadOnly Property NameStr() As String
            Get
                Dim a As Integer, r As String
                r = ""
                If Not name Is Nothing Then
                    For a = 0 To name.Count - 1
                        If Asc(name(a)) > 0 Then
                            r = r & name(a)
                        End If
                    Next
                End If

                Return r
            End Get
        End Property
    End Structure
#End Region

End Namespace


#End Region

#Region "Classes"

Namespace ASIO
    ''' <summary>
    ''' One instance owns one driver object pointer, the unmanaged callback record and the driver
    ''' facts cached at init.
    ''' </summary>
    Public Class AsioClass

        Private Const S_OK = 0
        Private Const CLSCTX_INPROC_SERVER = 1

        ''' <summary>
        ''' All four callback delegates must be assigned before ASIOCreateBuffers turns them into
        ''' native function pointers; holding them in fields keeps the delegates alive as long as
        ''' this object is, which the driver's later calls depend on.
        ''' </summary>
        Public bufferSwitch As AsioClass.del_bufferSwitch
        Public sampleRateDidChange As AsioClass.del_sampleRateDidChange
        Public asioMessage As AsioClass.del_asioMessage
        Public bufferSwitchTimeInfo As AsioClass.del_bufferSwitchTimeInfo

        ''' <summary>
        ''' After ASIOCreateBuffers this holds the same address as Callbacks.
        ''' </summary>
        Private globalPtr1 As IntPtr 'pointer to CallbackAddress_Struct struct
        ''' <summary>
        ''' Unmanaged copy of the callback record handed to the driver; replaced on each
        ''' ASIOCreateBuffers call and freed in ASIOExit.
        ''' </summary>
        Private Callbacks As IntPtr 'pointer to &globalPtr1

        ''' <summary>
        ''' Filled by ASIOInit from driver queries and zero or empty until then, which
        ''' ValidBufferSize relies on through wBuffer_maxSize. While wErrorMsg is non-empty,
        ''' ErrorMessage returns it instead of asking the driver.
        ''' </summary>
        Private wDriverInternalName As String, wDriverVersion As Integer,
            wInputChannels As Integer, wOutputChannels As Integer,
            wBuffer_minSize As Integer, wBuffer_maxSize As Integer,
            wBuffer_preferredSize As Integer, wBuffer_granularity As Integer,
            wErrorMsg As String, wOutputReadySupport As Boolean

        ''' <summary>
        ''' Private delegates wrap driver methods used only inside the class; the public ones are
        ''' called directly by callers, each taking This as its first argument.
        ''' </summary>
        Private init As AsioClass.d_init

        Private getDriverName As AsioClass.d_getDriverName

        Private getDriverVersion As AsioClass.d_getDriverVersion
        Private getErrorMessage As AsioClass.d_getErrorMessage
        Public start As AsioClass.d_start
        Public [stop] As AsioClass.d_stop
        Private getChannels As AsioClass.d_getChannels
        Private getLatencies As AsioClass.d_getLatencies
        Public ASIOGetBufferSize As AsioClass.d_getBufferSize
        Public ASIOCanSampleRate As AsioClass.d_canSampleRate
        Public ASIOGetSampleRate As AsioClass.d_getSampleRate
        Public ASIOSetSampleRate As AsioClass.d_setSampleRate
        Private pvgetClockSources As AsioClass.d_getClockSources
        Public ASIOSetClockSource As AsioClass.d_setClockSource
        Public ASIOGetSamplePosition As AsioClass.d_getSamplePosition
        Public pvgetChannelInfo As AsioClass.d_getChannelInfo
        Private pvcreateBuffers As AsioClass.d_createBuffers
        Public ASIODisposeBuffers As AsioClass.d_disposeBuffers
        Public ASIOControlPanel As AsioClass.d_controlPanel
        Public ASIOFuture As AsioClass.d_future
        Public ASIOOutputReady As AsioClass.d_outputReady
        ''' <summary>
        ''' Driver interface pointer obtained by QueryInterface in ASIOInit; zero before init and
        ''' after ASIOExit.
        ''' </summary>
        Private QueriedPointer As IntPtr

        Public ReadOnly Property [This]() As IntPtr
            Get
                Return Me.QueriedPointer
            End Get
        End Property
        Public ReadOnly Property Buffer_MinSize() As Integer
            Get
                Return Me.wBuffer_minSize
            End Get
        End Property
        Public ReadOnly Property Buffer_MaxSize() As Integer
            Get
                Return Me.wBuffer_maxSize
            End Get
        End Property
        Public ReadOnly Property Buffer_preferredSize() As Integer
            Get
                Return Me.wBuffer_preferredSize
            End Get
        End Property

        Public ReadOnly Property Buffer_granularity() As Integer
            Get
                Return Me.wBuffer_granularity
            End Get
        End Property
        Public ReadOnly Property OutputReadySupport() As Boolean
            Get
                Return Me.wOutputReadySupport
            End Get
        End Property
        ''' <summary>
        ''' Asks the driver on every read rather than caching; the driver's return code is
        ''' discarded.
        ''' </summary>
        Public ReadOnly Property InputLatency() As Integer
            Get
                Dim a As Integer, b As Integer
                Me.getLatencies.Invoke(Me.QueriedPointer, a, b)
                Return a
            End Get
        End Property
        Public ReadOnly Property OutputLatency() As Integer
            Get
                Dim a As Integer, b As Integer
                Me.getLatencies.Invoke(Me.QueriedPointer, a, b)
                Return b
            End Get
        End Property
        Public ReadOnly Property InputChannels() As Integer
            Get
                Return Me.wInputChannels
            End Get
        End Property
        Public ReadOnly Property OutputChannels() As Integer
            Get
                Return Me.wOutputChannels
            End Get
        End Property
        Public ReadOnly Property DriverVersion() As Integer
            Get
                Return Me.wDriverVersion
            End Get
        End Property
        ''' <summary>
        ''' A stored local message wins; otherwise the driver writes its own message into a 256-byte
        ''' unmanaged buffer, which is read as ANSI text and freed before returning.
        ''' </summary>
        Public ReadOnly Property ErrorMessage() As String
            Get
                If Me.wErrorMsg <> "" Then
                    ErrorMessage = Me.wErrorMsg
                Else
                    Dim a As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(256)
                    Me.getErrorMessage.Invoke(Me.QueriedPointer, a)
                    Dim b As String = Marshal.PtrToStringAnsi(a)
                    System.Runtime.InteropServices.Marshal.FreeHGlobal(a)
                    Return b
                End If
            End Get
        End Property

    ''' <summary>
    ''' Four native function pointers in the order bufferSwitch, sampleRateDidChange, asioMessage,
    ''' bufferSwitchTimeInfo; the driver reads them by position, so this order must be kept.
    ''' </summary>
    Private Structure CallbackAddress_Struct
        Dim c1 As IntPtr
        Dim c2 As IntPtr
        Dim c3 As IntPtr
        Dim c4 As IntPtr
    End Structure

    ''' <summary>
    ''' Callbacks invoked by the driver use the C calling convention.
    ''' </summary>
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Public Delegate Sub del_bufferSwitch(ByVal index As Integer, ByVal processNow As Integer)
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Public Delegate Sub del_sampleRateDidChange(ByVal sRate As Double)
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Public Delegate Function del_asioMessage(ByVal selector As Int32, ByVal value As Int32, ByVal message As IntPtr, ByRef opt As Double) As Int32
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Public Delegate Function del_bufferSwitchTimeInfo(ByVal timeInfo As IntPtr, ByVal index As Integer, ByVal processNow As Integer) As IntPtr

    ''' <summary>
    ''' Driver methods are called through its method table with ThisCall, so the object pointer
    ''' travels as the hidden first argument; pass This as each delegate's this parameter.
    ''' </summary>
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_controlPanel(ByVal this As IntPtr) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_future(ByVal this As IntPtr, ByVal selector As Integer, ByVal params As IntPtr) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_start(ByVal this As IntPtr) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_stop(ByVal this As IntPtr) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Private Delegate Function d_createBuffers(ByVal this As IntPtr, ByVal bufferInfosAddress As IntPtr, ByVal numChannels As Integer, ByVal bufferSize As Integer, ByVal callbacks As IntPtr) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_disposeBuffers(ByVal this As IntPtr) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_getBufferSize(ByVal this As IntPtr, ByRef minSize As Integer, ByRef maxSize As Integer, ByRef preferredSize As Integer, ByRef granularity As Integer) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_setClockSource(ByVal this As IntPtr, ByVal reference As Integer) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_getSampleRate(ByVal this As IntPtr, ByRef sampleRate As Double) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_setSampleRate(ByVal this As IntPtr, ByVal sampleRate As Double) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_getClockSources(ByVal this As IntPtr, ByVal ClocksAddress As IntPtr, ByRef numSources As Int32) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_canSampleRate(ByVal this As IntPtr, ByVal sampleRate As Double) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_getSamplePosition(ByVal this As IntPtr, ByRef sPos As ASIOSamples, ByRef tStamp As ASIOTimeStamp) As ASIOError

    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_getChannelInfo(ByVal this As IntPtr, ByRef info As ASIOChannelInfo) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Public Delegate Function d_outputReady(ByVal this As IntPtr) As ASIOError

    ''' <summary>
    ''' ASIOInit treats a nonzero result from the driver's init as success.
    ''' </summary>
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Private Delegate Function d_init(ByVal this As IntPtr, ByRef sysHandle As Int32) As Int32
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Private Delegate Sub d_getDriverName(ByVal this As IntPtr, ByVal CharArrayAddress As IntPtr)
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Private Delegate Function d_getDriverVersion(ByVal this As IntPtr) As Int32
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Private Delegate Sub d_getErrorMessage(ByVal this As IntPtr, ByVal CharArrayAddress As IntPtr)
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Private Delegate Function d_getChannels(ByVal this As IntPtr, ByRef numInputChannels As Int32, ByRef numOutputChannels As Int32) As ASIOError
    <Runtime.InteropServices.UnmanagedFunctionPointer(CallingConvention.ThisCall)> _
    Private Delegate Function d_getLatencies(ByVal this As IntPtr, ByRef inputLatency As Int32, ByRef outputLatency As Int32) As ASIOError
    ''' <summary>
    ''' Creates a COM object in-process and returns its interface pointer through VTablePtr; S_OK
    ''' (0) means success.
    ''' </summary>
    <Runtime.InteropServices.DllImport("ole32.dll", EntryPoint:="CoCreateInstance", ExactSpelling:=True)> _
    Public Shared Function CoCreateInstance(ByRef clsid As Guid, <Runtime.InteropServices.MarshalAs(UnmanagedType.Interface)> ByVal punkOuter As Object, ByVal context As Integer, ByRef iid As Guid, ByRef VTablePtr As IntPtr) As Integer
    End Function

        ''' <summary>
        ''' Returns True only when creation, marshalling, the driver's init and every follow-up
        ''' query succeed; otherwise the reason is left in wErrorMsg or, after init has run, comes
        ''' from the driver through ErrorMessage.
        ''' </summary>
        Public Function ASIOInit(ByVal clsid As Guid, ByRef sysHandle%) As Boolean

        Dim createResult As Integer, hrVTablePtr As IntPtr, ok As Integer

        ' Set first so that a failed CoCreateInstance, which falls through to return False, still
        ' leaves a message.
        wErrorMsg = "Error loading Driver (CoCreateInstance)"
        ' The class id is passed as the requested interface id as well.
        createResult = CoCreateInstance(clsid, Nothing, CLSCTX_INPROC_SERVER, clsid, hrVTablePtr)
        If createResult = S_OK Then
            Try
                ' The same id is queried again to obtain the pointer every later call uses.
                Marshal.QueryInterface(hrVTablePtr, clsid, Me.QueriedPointer)
                ' QueriedPointer holds its own reference, which ASIOExit releases.
                Marshal.Release(hrVTablePtr)
                ' Must run after QueriedPointer is set, since it reads the method table through
                ' that pointer.
                Me.InitDelegates()
            Catch ex As Exception
                Me.wErrorMsg = "Error marshalling driver." & ControlChars.CrLf & ex.Message
                ASIOInit = False
                Exit Function
            End Try
            Try
                ' sysHandle is passed to the driver by reference, so the driver may change the
                ' caller's value.
                ok = Me.init.Invoke(Me.This, sysHandle)
            Catch ex As Exception
                Me.wErrorMsg = "Error calling init." & ControlChars.CrLf & ex.Message
                ASIOInit = False
                Exit Function
            End Try
            ' Cleared once init has returned, so ErrorMessage now asks the driver; a zero result
            ' from init then returns False with the driver's message available.
            wErrorMsg = ""
            If ok <> 0 Then
                Try

                    ' 100-byte buffer for the driver name, read as ANSI text and freed right
                    ' after.
                    Dim strBuf As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(100)

                    getDriverName.Invoke(Me.QueriedPointer, strBuf)
                    wDriverInternalName = Marshal.PtrToStringAnsi(strBuf)
                    wDriverVersion = Me.getDriverVersion.Invoke(Me.QueriedPointer)

                    Marshal.FreeHGlobal(strBuf)

                    Me.getChannels.Invoke(Me.QueriedPointer, wInputChannels, wOutputChannels)
                    ' Fills the four buffer limits that ValidBufferSize checks against.
                    Me.ASIOGetBufferSize.Invoke(Me.This, Me.wBuffer_minSize, Me.wBuffer_maxSize, Me.wBuffer_preferredSize, Me.wBuffer_granularity)
                    ' outputReady is called once here as a probe; only an ASE_OK answer marks
                    ' support.
                    If Me.ASIOOutputReady.Invoke(Me.This) = ASIOError.ASE_OK Then
                        Me.wOutputReadySupport = True
                    End If
                Catch ex As Exception
                    wErrorMsg = ex.Message
                    ASIOInit = False
                    Exit Function
                End Try
                Return True 'kSuccessful
            End If
        End If
        Return False '"Driver failed to initialize."

    End Function

    ''' <summary>
    ''' Set info.channel and info.isInput first; the driver fills the rest, its name into the
    ''' 32-character field that Init sizes.
    ''' </summary>
    Public Function ASIOGetChannelInfo(ByVal this As IntPtr, ByRef info As ASIOChannelInfo) As ASIOError
        ' A ByValArray field must be sized before marshalling; Init gives it the 32 entries the
        ' attribute declares.
        If info.name Is Nothing Then info.Init()
        Return Me.pvgetChannelInfo.Invoke(this, info)
    End Function

    ''' <summary>
    ''' Hands the first numChannels entries of bufferInfos to the driver, with the callback record
    ''' built from the four callback fields, and copies back the buffer addresses the driver fills
    ''' in. The record stays allocated while the driver may call it; ASIOExit frees it.
    ''' </summary>
    Public Function ASIOCreateBuffers(ByVal this As IntPtr, ByVal bufferInfos() As ASIOBufferInfo, ByVal numChannels As Integer, ByVal bufferSize As Integer) As ASIOError
        ' Builds the callback record from the delegate fields, so all four must be set before this
        ' call.
        Dim cb As CallbackAddress_Struct
        cb.c1 = Marshal.GetFunctionPointerForDelegate(Me.bufferSwitch)
        cb.c2 = Marshal.GetFunctionPointerForDelegate(Me.sampleRateDidChange)
        cb.c3 = Marshal.GetFunctionPointerForDelegate(Me.asioMessage)
        cb.c4 = Marshal.GetFunctionPointerForDelegate(Me.bufferSwitchTimeInfo)
        ' A record from an earlier call is freed before the new one replaces it.
        If Me.Callbacks <> IntPtr.Zero Then Marshal.FreeHGlobal(Me.Callbacks)
        Me.Callbacks = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(CallbackAddress_Struct)))
        Marshal.StructureToPtr(cb, Me.Callbacks, False)
        Me.globalPtr1 = Me.Callbacks

        Dim infoSize As Integer = Marshal.SizeOf(GetType(ASIOBufferInfo))
        ' The driver expects one contiguous array; entry i is written at offset i * infoSize, so
        ' the third channel starts at 2 * infoSize bytes.
        Dim infosPtr As IntPtr = Marshal.AllocHGlobal(infoSize * numChannels)
        For i As Integer = 0 To numChannels - 1
            ' bufferInfos must hold at least numChannels entries.
            Marshal.StructureToPtr(bufferInfos(i), infosPtr + i * infoSize, False)
        Next
        Dim err As ASIOError = Me.pvcreateBuffers.Invoke(this, infosPtr, numChannels, bufferSize, Me.Callbacks)
        For i As Integer = 0 To numChannels - 1
            ' Reading each entry back gives the caller the buffer addresses the driver wrote; the
            ' array is a reference, so these updates reach the caller even though it is passed
            ' ByVal.
            bufferInfos(i) = CType(Marshal.PtrToStructure(infosPtr + i * infoSize, GetType(ASIOBufferInfo)), ASIOBufferInfo)
        Next
        ' Only the info array is freed here; the callback record must outlive this call.
        Marshal.FreeHGlobal(infosPtr)
        Return err
    End Function

    ''' <summary>
    ''' Checks a size against the limits cached by ASIOInit under the granularity rule: 0 allows
    ''' only the preferred size, -1 allows powers of two, and a positive step allows min plus a
    ''' whole number of steps.
    ''' </summary>
    Public Function ValidBufferSize(ByVal BufferSize As Integer) As Boolean
        'yup i pretty much ignore the warning about the preferred size for now.
        Dim a As Integer
        ' A zero max means the limits were never read, so every size is rejected.
        If wBuffer_maxSize = 0 Then
            'cannot determine buffer size->bufferinfo not called yet or failed
            Return False
        End If

        If BufferSize < wBuffer_minSize Then Return False
        If BufferSize > wBuffer_maxSize Then Return False
        ' With granularity 0 and preferred 256, only 256 passes, provided it also lies within min
        ' and max.
        If wBuffer_granularity = 0 Then
            If wBuffer_preferredSize <> BufferSize Then
                Return False
            Else
                Return True
            End If
        ElseIf wBuffer_granularity = -1 Then
            ' Tries 2^0 through 2^16, i.e. 1 to 65536; 512 passes as 2^9 and 500 fails, after the
            ' min and max checks above.
            For a = 0 To 16
                If BufferSize = System.Math.Pow(2, a) Then
                    Return True 'yes, its valid
                End If
            Next
            Return False 'bufferSize is not a power of two.
        ElseIf wBuffer_granularity > 0 Then
            ' Steps up from min by the granularity; with min 64, max 256 and granularity 64, the
            ' sizes 64, 128, 192 and 256 pass and 100 is rejected.
            a = Me.wBuffer_minSize
            While a <= Me.wBuffer_maxSize
                If a = BufferSize Then Return True 'yes, its valid. this whole function should return uint.
                a += Me.wBuffer_granularity
            End While
            Return False ' the buffersize is not correct
        Else
            ' Any negative granularity other than -1 raises an exception instead of returning.
            Throw New Exception("ASIOClass::ValidBufferSize" & ControlChars.CrLf & "Unknown buffer granularity")
        End If
    End Function
    ''' <summary>
    ''' Reads the method table address from the object's first pointer-sized word, copies the first
    ''' 24 entries and wraps each slot as a typed delegate. Slots 0 to 2 hold the standard IUnknown
    ''' methods, so driver methods start at slot 3; each index must match the driver's method order
    ''' and each delegate type its signature.
    ''' </summary>
    Private Sub InitDelegates()
        Dim vTablePtr As IntPtr = Marshal.ReadIntPtr(Me.QueriedPointer, 0)
        ' Only the first 24 entries are filled by the copy below.
        Dim vTableArray(31 - 1) As IntPtr ' we need 24 entries count from 0
        Marshal.Copy(vTablePtr, vTableArray, 0, 24)

        init = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(3), GetType(d_init)), d_init)

        getDriverName = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(4), GetType(d_getDriverName)), d_getDriverName)

        getDriverVersion = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(5), GetType(d_getDriverVersion)), d_getDriverVersion)
        getErrorMessage = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(6), GetType(d_getErrorMessage)), d_getErrorMessage)
        start = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(7), GetType(d_start)), d_start)
        [stop] = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(8), GetType(d_stop)), d_stop)
        getChannels = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(9), GetType(d_getChannels)), d_getChannels)
        getLatencies = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(10), GetType(d_getLatencies)), d_getLatencies)
        ASIOGetBufferSize = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(11), GetType(d_getBufferSize)), d_getBufferSize)
        ASIOCanSampleRate = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(12), GetType(d_canSampleRate)), d_canSampleRate)
        ASIOGetSampleRate = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(13), GetType(d_getSampleRate)), d_getSampleRate)
        ASIOSetSampleRate = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(14), GetType(d_setSampleRate)), d_setSampleRate)
        pvgetClockSources = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(15), GetType(d_getClockSources)), d_getClockSources)
        ASIOSetClockSource = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(16), GetType(d_setClockSource)), d_setClockSource)
        ASIOGetSamplePosition = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(17), GetType(d_getSamplePosition)), d_getSamplePosition)
        pvgetChannelInfo = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(18), GetType(d_getChannelInfo)), d_getChannelInfo)
        pvcreateBuffers = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(19), GetType(d_createBuffers)), d_createBuffers)
        ASIODisposeBuffers = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(20), GetType(d_disposeBuffers)), d_disposeBuffers)
        ASIOControlPanel = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(21), GetType(d_controlPanel)), d_controlPanel)
        ASIOFuture = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(22), GetType(d_future)), d_future)
        ASIOOutputReady = CType(Marshal.GetDelegateForFunctionPointer(vTableArray(23), GetType(d_outputReady)), d_outputReady)
    End Sub
    ''' <summary>
    ''' Does nothing when no driver is held; the pointer is zeroed at the end, so a repeated call is
    ''' skipped.
    ''' </summary>
    Public Sub ASIOExit()
        If Me.QueriedPointer <> 0 Then
            Try
                ' Errors from disposing are swallowed so the rest of the cleanup still runs.
                Me.ASIODisposeBuffers.Invoke(Me.This)
            Catch ex As Exception
            End Try
            System.Runtime.InteropServices.Marshal.FreeHGlobal(Me.Callbacks)
            ' Drops the reference that QueryInterface added in ASIOInit.
            Marshal.Release(Me.QueriedPointer)
            Me.QueriedPointer = 0
        End If
    End Sub
    End Class
End Namespace

#End Region
