' Hosts a native VST 2 plug-in DLL as a node in the engine's data-flow graph, pulling audio and
' MIDI from upstream objects and writing the plug-in's output into the inherited Buffer. LoadVST
' must run first: it finds the entry point, hands it HostCallback, wraps the returned AEffect's
' function pointers as delegates and fills Info. Then Init (open, suspend, set rate and block
' size), Start (resume) and repeated RequestData_Internal calls follow, and Free undoes it all.
' AEffectPTR and Dispatcher are shared by every call into the plug-in. A Dispatcher of Nothing
' means not loaded or already freed. The Program_* members read and set parameters and store them
' in a small binary file tagged "Chunk01" or "Params01", and ShowEditor embeds the plug-in's own
' window, which a 100 ms timer keeps idling.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Sorting a list of these objects orders them by EffectType through CompareTo, independent of load
''' order or name.
''' </summary>
Public Class VSTFx
    Inherits DataFlow_ParentClass
    Implements IComparable(Of VSTFx)

    ''' <summary>
    ''' CompareTo uses the declaration order here, so sorted chains run Gate first and Reverb last;
    ''' inserting a member shifts the order of everything after it.
    ''' </summary>
    Public Enum VST_FX_Type
        Gate
        EQ
        Compressor
        Distortion
        Chorus
        Flanger
        Misc_FX
        Delay
        Reverb
    End Enum

    ''' <summary>
    ''' The plug-in's exported entry point: it receives the host callback and returns a pointer to
    ''' its AEffect structure, or the call is rejected later if the magic number does not match.
    ''' </summary>
    Private Delegate Function VSTPluginMain(ByVal Callback As VSTCALLBACK) As IntPtr
    ''' <summary>
    ''' One signature serves both directions: the plug-in's dispatcher and the host callback handed
    ''' to the plug-in, both cdecl.
    ''' </summary>
    <UnmanagedFunctionPointerAttribute(CallingConvention.Cdecl)> Private Delegate Function VSTCALLBACK(ByVal AEffect As IntPtr, ByVal OpCode As Integer, ByVal Index As Integer, ByVal value As IntPtr, ByVal ptr As IntPtr, ByVal opt As Single) As IntPtr
    <UnmanagedFunctionPointerAttribute(CallingConvention.Cdecl)> Private Delegate Function AEffectSetParameterProc(ByVal AEffect As IntPtr, ByVal Index As Integer, ByVal Value As Single) As IntPtr
    <UnmanagedFunctionPointerAttribute(CallingConvention.Cdecl)> Private Delegate Function AEffectGetParameterProc(ByVal AEffect As IntPtr, ByVal Index As Integer) As Single
    ''' <summary>
    ''' Input and Outputs marshal as arrays of channel pointers; each pointer addresses sampleFrames
    ''' consecutive Single samples, and the plug-in writes its result straight into the output
    ''' blocks.
    ''' </summary>
    <UnmanagedFunctionPointerAttribute(CallingConvention.Cdecl)> Private Delegate Sub AEffectProcessProc(ByVal AEffect As IntPtr, ByVal Input() As IntPtr, ByVal Outputs() As IntPtr, ByVal sampleFrames As Integer)

    ''' <summary>
    ''' With Pack 1 the six Int32 fields take 24 bytes and the eight Byte fields 8 more, giving the
    ''' 32 bytes that Init stores in byteSize.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> Private Structure VstMidiEvent
        Public type As Int32 ' 1 for MIDI event
        Public byteSize As Int32 ' always 32 bytes
        Public deltaFrames As Int32 ' sample frames since the last call to process()
        Public flags As Int32 ' none defined yet; should be zero.
        Public noteLength As Int32 ' (in sample frames) of entire note if available, else 0
        Public noteOffset As Int32 ' offset (in sample frames) into note from note start if available, else 0
        Public midiDataByte1 As Byte
        Public midiDataByte2 As Byte
        Public midiDataByte3 As Byte ' 1 to 3 MIDI bytes;
        Public midiDataByte4 As Byte ' here, stored as a single int
        Public detune As Byte '-64 to +63 cents (for scales other than 'well-tempered') 'nuance'
        Public noteOffVelocity As Byte ' 0 to 127 - not used
        Public reserved1 As Byte ' zero
        Public reserved2 As Byte ' zero

        ''' <summary>
        ''' Only type and byteSize need setting; every other field of a freshly allocated array
        ''' element is already zero.
        ''' </summary>
        Public Sub Init()
            type = 1
            byteSize = 32
        End Sub
    End Structure

    ''' <summary>
    ''' Filled by LoadVstInfo from the plug-in's answers; the fields are public so that
    ''' GetSerializedText can turn them into XML.
    ''' </summary>
    Public Class VST_INFO_Class
        Public effectName As String
        Public effectVersion As Int32
        Public effectWrittenForVstVersion As Int32
        Public productName As String
        Public vendorName As String
        Public initialDelay As Int32
        Public HasEditor As Boolean
        Public editorWidth As Int32
        Public editorHeight As Int32
        Public numPrograms As Int32
        Public numParams As Int32
        Public numInputs As Int32
        Public numOutputs As Int32
        Public midiInputChannels As Int32
        Public isInstrument As Boolean
        Public usesProgramChunks As Boolean
        Public dllPath As String
        Public HasTail As Boolean
        Public CanReplacingProcess As Boolean

        Public CanDO_receiveVstEvents As Boolean
        Public CanDO_receiveVstMidiEvent As Boolean
        Public CanDO_midiProgramNames As Boolean

        ''' <summary>
        ''' XmlSerializer writes every public field of this instance, so adding a public field
        ''' changes the XML output.
        ''' </summary>
        Public Function GetSerializedText() As String
            Dim mySerializer As New System.Xml.Serialization.XmlSerializer(Me.GetType)
            Dim wr As New System.IO.StringWriter
            mySerializer.Serialize(wr, Me)
            Return wr.ToString
        End Function
    End Class

    ''' <summary>
    ''' VBByRefStr passes the VB string by reference in the form the Windows API expects for a path.
    ''' </summary>
    <DllImportAttribute("kernel32", EntryPoint:="LoadLibrary", SetLastError:=True, CharSet:=CharSet.Auto)> Private Shared Function LoadLibrary(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef LibFilePath As String) As IntPtr
    End Function
    <DllImportAttribute("kernel32", EntryPoint:="GetProcAddress", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)> Private Shared Function GetProcAddress(ByVal ModuleHandle As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ProcName As String) As IntPtr
    End Function
    <DllImportAttribute("kernel32", EntryPoint:="FreeLibrary", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)> Private Shared Function FreeLibrary(ByVal ModuleHandle As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Capabilities the host reports to the plug-in; HostCallback compares the plug-in's
    ''' audioMasterCanDo query against these without regard to case and answers 1 on a match.
    ''' </summary>
    Private HostCanDOs() As String = {"sendVstEvents", "sendVstMidiEvent", "sendVstTimeInfo", "supplyIdle"}


    ''' <summary>
    ''' Declared WithEvents so wEditorForm_FormClosing is attached to whatever form is assigned
    ''' here.
    ''' </summary>
    Protected WithEvents wEditorForm As frmVSTHolder
    ''' <summary>
    ''' Stored in a field so the same delegate instance is added to each editor timer LoadVST
    ''' creates.
    ''' </summary>
    Private EditorTimerDelegate As New EventHandler(AddressOf EditorTimerPROC)
    Private EditorTimer As System.Windows.Forms.Timer

#Region "Calls"
    ''' <summary>
    ''' The delegates are kept in fields because the plug-in keeps the native pointer to
    ''' CallbackPtr; the garbage collector would otherwise be free to collect the delegate while the
    ''' plug-in still calls it.
    ''' </summary>
    Private AEffectPTR As IntPtr
    Private AEffect As VstConstants.AEffect
    Private SetParameterProc As AEffectSetParameterProc
    Private GetParameterProc As AEffectGetParameterProc
    Private Dispatcher As VSTCALLBACK
    Private processReplacing As AEffectProcessProc
    Private pluginMain As VSTPluginMain
    Private CallbackPtr As VSTCALLBACK
#End Region

    ''' <summary>
    ''' Returns False when neither entry-point name is exported or the returned structure has the
    ''' wrong magic number; Init, Start and the editor do nothing until this succeeds because
    ''' Dispatcher stays Nothing.
    ''' </summary>
    Public Overridable Function LoadVST(ByVal dllPath As String) As Boolean
        pluginMain = CType(ApiInvoke(dllPath, "VSTPluginMain", GetType(VSTPluginMain)), VSTPluginMain)
        If pluginMain Is Nothing Then
            ' "VSTPluginMain" is tried first and "main" second; ApiInvoke reuses the already
            ' loaded module for the second lookup.
            pluginMain = CType(ApiInvoke(dllPath, "main", GetType(VSTPluginMain)), VSTPluginMain)
        End If
        If pluginMain Is Nothing Then Return False

        CallbackPtr = AddressOf HostCallback

        ' The plug-in may call HostCallback during this call, before Dispatcher is set, which is
        ' why the audioMasterNeedIdle branch checks Dispatcher for Nothing.
        AEffectPTR = pluginMain(CallbackPtr)

        ' PtrToStructure makes a managed copy of the AEffect at this moment; later reads of
        ' AEffect fields use this copy.
        AEffect = CType(Marshal.PtrToStructure(AEffectPTR, GetType(VstConstants.AEffect)), VstConstants.AEffect)
        If AEffect.magic <> VstConstants.kEffectMagic Then Return False

        ' These four delegates must be bound before LoadVstInfo, which queries the plug-in through
        ' Dispatcher.
        Dispatcher = CType(Marshal.GetDelegateForFunctionPointer(AEffect.dispatcher, GetType(VSTCALLBACK)), VSTCALLBACK)
        processReplacing = CType(Marshal.GetDelegateForFunctionPointer(AEffect.processReplacing, GetType(AEffectProcessProc)), AEffectProcessProc)
        SetParameterProc = CType(Marshal.GetDelegateForFunctionPointer(AEffect.setParameter, GetType(AEffectSetParameterProc)), AEffectSetParameterProc)
        GetParameterProc = CType(Marshal.GetDelegateForFunctionPointer(AEffect.getParameter, GetType(AEffectGetParameterProc)), AEffectGetParameterProc)

        LoadVstInfo(dllPath)

        ' The timer stays idle until ShowEditor starts it with a 100 ms period.
        EditorTimer = New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler EditorTimer.Tick, EditorTimerDelegate

        ' Writes the parameters as they stand right after loading into the temporary file, which
        ' Free deletes.
        Program_SaveToFile(TmpFilePath)

        Return True
    End Function

    ''' <summary>
    ''' Setting the property raises BypassChanged every time, even when the value does not change.
    ''' </summary>
    Public Property Bypass As Boolean
        Get
            Return wByPass
        End Get
        Set(ByVal Value As Boolean)
            wByPass = Value
            RaiseEvent BypassChanged(Me)
        End Set
    End Property
    Public Event BypassChanged(ByVal Sender As VSTFx)

    Private Sub Suspend()
        ' effMainsChanged with value 0 switches the plug-in off; [Resume] sends the same opcode
        ' with value 1.
        Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effMainsChanged, 0, 0, Nothing, 0)
    End Sub

    Private Sub [Resume]()
        Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effMainsChanged, 0, 1, Nothing, 0)
    End Sub

    Private Sub startProcess()
        Dispatcher(AEffectPTR, VstConstants.AEffectXOpcodes.effStartProcess, 0, 0, Nothing, 0)
    End Sub

    Private Sub stopProcess()
        Dispatcher(AEffectPTR, VstConstants.AEffectXOpcodes.effStopProcess, 0, 0, Nothing, 0)
    End Sub

    ''' <summary>
    ''' Returns False as soon as any character is below 0x20 (a control character); an empty string
    ''' returns True.
    ''' </summary>
    Private Function pvIsValidString(ByVal Str As String) As Boolean
        For n As Integer = 0 To Str.Length - 1
            If (Asc(Str.Chars(n)) < &H20) Then Return False
        Next
        Return True
    End Function
    Private Sub LoadVstInfo(ByVal dllPath As String)

        ' The dispatcher's IntPtr return is narrowed to Integer here and in the other numeric
        ' queries.
        Info.effectWrittenForVstVersion = CInt(Dispatcher(AEffectPTR, VstConstants.AEffectXOpcodes.effGetVstVersion, 0, 0, Nothing, 0.0F))

        Info.numInputs = AEffect.numInputs
        Info.numOutputs = AEffect.numOutputs
        Info.numParams = AEffect.numParams
        Info.numPrograms = AEffect.numPrograms
        Info.initialDelay = AEffect.initialDelay

        ' Each string is read through a 512-byte buffer by Dispatcher_ToString and ends at the
        ' first zero byte.
        Dispatcher_ToString(VstConstants.AEffectXOpcodes.effGetEffectName, 0, 0, Info.effectName, 0)
        Dispatcher_ToString(VstConstants.AEffectXOpcodes.effGetVendorString, 0, 0, Info.vendorName, 0)
        Dispatcher_ToString(VstConstants.AEffectXOpcodes.effGetProductString, 0, 0, Info.productName, 0)

        ' Name fallback: the effect name if clean, else the product name if clean, else the DLL
        ' file name; for a path ending in Foo.dll with both names rejected, effectName becomes
        ' "Foo".
        If (Not pvIsValidString(Info.effectName)) Then
            If (pvIsValidString(Info.productName)) Then
                Info.effectName = Info.productName
            Else
                Info.effectName = System.IO.Path.GetFileNameWithoutExtension(dllPath)
            End If
        End If
        Info.dllPath = dllPath

        ' Each capability is one bit in AEffect.flags; a nonzero AND means the bit is set.
        Info.isInstrument = ((AEffect.flags And VstConstants.VstAEffectFlags.effFlagsIsSynth) <> 0)
        Info.HasEditor = ((AEffect.flags And VstConstants.VstAEffectFlags.effFlagsHasEditor) <> 0)
        Info.CanReplacingProcess = ((AEffect.flags And VstConstants.VstAEffectFlags.effFlagsCanReplacing) <> 0)
        Info.usesProgramChunks = ((AEffect.flags And VstConstants.VstAEffectFlags.effFlagsProgramChunks) <> 0)

        Info.midiInputChannels = CInt(Dispatcher(AEffectPTR, VstConstants.AEffectXOpcodes.effGetNumMidiInputChannels, 0, 0, Nothing, 0))

        Dim GetTailRes As Integer = CInt(Dispatcher(AEffectPTR, VstConstants.AEffectXOpcodes.effGetTailSize, 0, 0, Nothing, 0))
        Info.HasTail = (GetTailRes = 0)

        Dim pRect As IntPtr
        Dim BufferRect() As Short

        If Info.HasEditor Then
            ' effEditGetRect stores a pointer to the plug-in's own rectangle in this buffer;
            ' ReadIntPtr follows that pointer and four Short values are copied: top, left, bottom,
            ' right.
            pRect = Marshal.AllocHGlobal(32)
            ReDim BufferRect(10)
            Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effEditGetRect, 0, 0, pRect, 0)
            Marshal.Copy(Marshal.ReadIntPtr(pRect, 0), BufferRect, 0, 4)
            Marshal.FreeHGlobal(pRect)
            ' Width is right minus left and height is bottom minus top; a rectangle of 0, 0, 300,
            ' 400 gives a 400 by 300 editor.
            Info.editorWidth = CShort(BufferRect(3) - BufferRect(1))
            Info.editorHeight = CShort(BufferRect(2) - BufferRect(0))
        End If

        Dim strPointer As IntPtr
        Dim ResultBool As Boolean

        ' Each capability string goes to the plug-in as an ANSI copy; only a reply of exactly 1
        ' counts as yes, so 0 or -1 both leave the flag False.
        For Each curStr As String In New String() {"receiveVstEvents", "receiveVstMidiEvent", "midiProgramNames"}
            strPointer = Marshal.StringToHGlobalAnsi(curStr)
            ResultBool = False
            If Dispatcher(AEffectPTR, VstConstants.AEffectXOpcodes.effCanDo, 0, 0, strPointer, 0) = CType(&H1, IntPtr) Then
                ResultBool = True
            End If
            Select Case curStr
                Case "receiveVstEvents"
                    Info.CanDO_receiveVstEvents = ResultBool
                Case "receiveVstMidiEvent"
                    Info.CanDO_receiveVstMidiEvent = ResultBool
                Case "midiProgramNames"
                    Info.CanDO_midiProgramNames = ResultBool
            End Select
            Marshal.FreeHGlobal(strPointer)
        Next

    End Sub

    ''' <summary>
    ''' Allocates a 512-byte buffer, lets the dispatcher write a zero-terminated ANSI string into
    ''' it, copies that into Str and frees the buffer; the return value is the dispatcher's own
    ''' result.
    ''' </summary>
    Private Function Dispatcher_ToString(ByVal OpCode As Integer, ByVal Index As Integer, ByVal value As Integer, ByRef Str As String, ByVal opt As Single) As Integer
        Dim ResultPtr As IntPtr = Marshal.AllocHGlobal(512)
        Dim res As Integer = CInt(Dispatcher(AEffectPTR, OpCode, Index, CType(value, IntPtr), ResultPtr, opt))
        Str = Marshal.PtrToStringAnsi(ResultPtr)
        Marshal.FreeHGlobal(ResultPtr)
        Return res
    End Function

    ''' <summary>
    ''' Answers the plug-in's requests to the host; any opcode not handled, and the cases without a
    ''' body, return IntPtr.Zero.
    ''' </summary>
    Private Function HostCallback(ByVal AEffect As IntPtr, ByVal OpCode As VstConstants.AudioMasterOpcodes, ByVal Index As Integer, ByVal value As Integer, ByVal ptr As IntPtr, ByVal opt As Single) As IntPtr
        Select Case OpCode
            Case VstConstants.AudioMasterOpcodesX.audioMasterCanDo
                Dim PlugCanDO_Name As String = Marshal.PtrToStringAnsi(ptr)
                For Each curStr As String In HostCanDOs
                    If (StrComp(PlugCanDO_Name, curStr, CompareMethod.Text) = 0) Then Return CType(&H1, IntPtr)
                Next
                Return CType(0, IntPtr)
            ' The empty cases for WantMidi and Automate fall through to the zero return,
            ' acknowledging the call without acting on it.
            Case VstConstants.AudioMasterOpcodesX.DECLARE_VST_DEPRECATED_audioMasterWantMidi
            Case VstConstants.AudioMasterOpcodes.audioMasterAutomate
            Case VstConstants.AudioMasterOpcodes.audioMasterCurrentId
                ' Reports this object's ObjectID with only its lower 28 bits kept.
                Return New IntPtr(ObjectID And &HFFFFFFF)
            Case VstConstants.AudioMasterOpcodes.audioMasterVersion
                Return New IntPtr(VstConstants.kVstVersion)
            Case VstConstants.AudioMasterOpcodes.audioMasterIdle
                ' Pumps pending window messages so the user interface keeps responding while the
                ' plug-in waits inside this call.
                Application.DoEvents()
            Case VstConstants.AudioMasterOpcodes.audioMasterNeedIdle
                If Dispatcher IsNot Nothing Then
                    ' A plug-in that answers effIdle with 1 sets Call_effIdle, after which
                    ' EditorTimerPROC sends effIdle on every tick.
                    If Dispatcher(AEffectPTR, VstConstants.AEffectXOpcodes.DEPRECATED_effIdle, 0, 0, Nothing, 0) = CType(1, IntPtr) Then
                        Call_effIdle = True
                    End If
                End If
            Case VstConstants.AudioMasterOpcodesX.audioMasterGetTime
                ' One unmanaged time-info block is kept per object: the previous one is freed and
                ' a new one is returned, so the plug-in must use the pointer before its next
                ' request; Free releases the last one.
                If VSTTimeInfo_Ptr.ToInt64 <> 0 Then
                    Marshal.FreeHGlobal(VSTTimeInfo_Ptr)
                End If

                Dim Timeinfo As VstConstants.VstTimeInfo
                VSTTimeInfo_Ptr = Marshal.AllocHGlobal(Marshal.SizeOf(Timeinfo))

                Timeinfo.samplePos = CurSamplePosition

                Timeinfo.sampleRate = wSampleRate
                ' value carries the fields the plug-in asks for; the flags start as that request
                ' and the bars, clock, cycle, SMPTE and time-signature bits are then cleared
                ' because those fields are not filled, telling the plug-in they are invalid.
                Timeinfo.flags = value
                If (value And VstConstants.VstTimeInfoFlags.kVstBarsValid) <> 0 Then Timeinfo.flags = Timeinfo.flags And Not (VstConstants.VstTimeInfoFlags.kVstBarsValid)
                If (value And VstConstants.VstTimeInfoFlags.kVstClockValid) <> 0 Then Timeinfo.flags = Timeinfo.flags And Not (VstConstants.VstTimeInfoFlags.kVstClockValid)
                If (value And VstConstants.VstTimeInfoFlags.kVstCyclePosValid) <> 0 Then Timeinfo.flags = Timeinfo.flags And Not (VstConstants.VstTimeInfoFlags.kVstCyclePosValid)

                ' DateTime ticks are 100 ns each, so multiplying by 100 gives nanoseconds.
                If (value And VstConstants.VstTimeInfoFlags.kVstNanosValid) <> 0 Then Timeinfo.nanoSeconds = DateTime.Now.Ticks * 100
                ' Beat position and tempo come from MidiClock at CurSamplePosition, which
                ' RequestData_Internal set for the block now being processed.
                If (value And VstConstants.VstTimeInfoFlags.kVstPpqPosValid) <> 0 Then Timeinfo.ppqPos = Me.MidiClock.GetBeatN_From_Sample(CurSamplePosition, MidiClock_PrevTempoMap)
                If (value And VstConstants.VstTimeInfoFlags.kVstSmpteValid) <> 0 Then Timeinfo.flags = Timeinfo.flags And Not (VstConstants.VstTimeInfoFlags.kVstSmpteValid)

                If (value And VstConstants.VstTimeInfoFlags.kVstTempoValid) <> 0 Then Timeinfo.tempo = Me.MidiClock.GetTempo_At_SampleN(CurSamplePosition, MidiClock_PrevTempoMap)
                If (value And VstConstants.VstTimeInfoFlags.kVstTimeSigValid) <> 0 Then Timeinfo.flags = Timeinfo.flags And Not (VstConstants.VstTimeInfoFlags.kVstTimeSigValid)

                Marshal.StructureToPtr(Timeinfo, VSTTimeInfo_Ptr, True)
                Return VSTTimeInfo_Ptr
        End Select

        'Unknown
        Return IntPtr.Zero
    End Function

    ''' <summary>
    ''' Loads the library only when ModuleHandle is still zero, so one module handle serves every
    ''' lookup of this object; returns Nothing when the library cannot be loaded or the export is
    ''' missing.
    ''' </summary>
    Private Function ApiInvoke(ByVal LibFilePath As String, ByVal MethodName As String, ByVal DelegateFunctionType As Type) As [Delegate]
        If ModuleHandle = 0 Then
            Try
                ModuleHandle = LoadLibrary(LibFilePath)
            Catch ex As TypeLoadException
                ' No Windows loader (kernel32) on this system: the plug-in does not load.
            End Try
        End If
        If ModuleHandle = 0 Then Return Nothing
        Dim pAddressOfFunctionToCall As IntPtr = GetProcAddress(ModuleHandle, MethodName)
        If pAddressOfFunctionToCall.ToInt64 = 0 Then Return Nothing
        Return Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall, DelegateFunctionType)
    End Function

    ''' <summary>
    ''' A temporary release only clears initialized, so RequestData_Internal returns StartNotCalled
    ''' until Init runs again; a full release runs once, guarded by Freed.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        initialized = False
        If TemporaryRelease Then Return True
        If Freed Then Return True

        ' The editor timer and window are shut down first because both call into the plug-in,
        ' which must still be open and loaded while they do.
        EditorTimer.Stop()

        If wEditorForm IsNot Nothing Then
            ' Closing raises FormClosing, whose handler sends effEditClose before the plug-in
            ' itself is closed below.
            wEditorForm.Close()
            wEditorForm.Dispose()
            wEditorForm = Nothing
        End If

        If EffOpen_Called Then
            ' effClose is sent only if effOpen was, and before FreeLibrary unloads the code the
            ' dispatcher points into.
            Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effClose, 0, 0, Nothing, 0)
            EffOpen_Called = False
        End If

        If ModuleHandle <> 0 Then
            FreeLibrary(ModuleHandle)
            ModuleHandle = 0
        End If

        If VSTTimeInfo_Ptr.ToInt64 <> 0L Then
            Marshal.FreeHGlobal(VSTTimeInfo_Ptr)
        End If

        ' The temporary program file is deleted if present; a failed delete is ignored.
        If TmpFilePath <> "" Then
            If (System.IO.File.Exists(TmpFilePath)) Then
                Try
                    System.IO.File.Delete(TmpFilePath)
                Catch ex As Exception
                End Try
            End If
        End If

        EditorTimer.Dispose()
        EditorTimer = Nothing
        ' Clearing Dispatcher makes Init, Start, Stop and ShowEditor return early on this freed
        ' object.
        Dispatcher = Nothing

        Freed = True
        Return True
    End Function
    ''' <summary>
    ''' Sets up the output format: 32-bit float samples, two channels stored as separate blocks
    ''' rather than interleaved, at the given sample rate.
    ''' </summary>
    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        Me.MidiClock = MidiClock
        DataInfo.BitsPerSamples = 32
        DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        DataInfo.SampleRate = SampleRate
        TotalChannels = 2
        ObjectID = AE.IDCounter
    End Sub

    ''' <summary>
    ''' Optional second stereo source; its two channels become plug-in inputs 2 and 3.
    ''' </summary>
    Public SideChainInput As DataFlow_ParentClass
    Public InputObj As DataFlow_ParentClass
    ''' <summary>
    ''' MIDI sources read in instrument mode; effects use SingleMidiInput instead.
    ''' </summary>
    Public MidiInputs As New List(Of MidiChannel)
    Public DisplayName As String
    Protected InternalEffect As Boolean = False
    Protected wByPass As Boolean
    ''' <summary>
    ''' Sized by Init like Buffer and never written, so copying it yields silence.
    ''' </summary>
    Private EmptyBuffer() As Single
    Public MidiClock As MidiClock
    Private MidiClock_PrevTempoMap As Int32

    Protected wSampleRate As Integer
    Protected wBufferSize As Integer

    ''' <summary>
    ''' Set by Init and by each processed block; read back by HostCallback when the plug-in asks for
    ''' the time position.
    ''' </summary>
    Private CurSamplePosition As Long
    Private VSTTimeInfo_Ptr As IntPtr


    Private Sub ProcessMidiEvents_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal EffectMode As Boolean)

    End Sub


    ''' <summary>
    ''' Ensures effOpen is sent once per load and effClose only after an effOpen.
    ''' </summary>
    Private EffOpen_Called As Boolean
    Private Call_effIdle As Boolean

    Private initialized As Boolean
    ''' <summary>
    ''' Gathers this block's MIDI, sorts it and hands it to the plug-in as one event list through
    ''' effProcessEvents; nothing is sent if the plug-in did not confirm receiveVstMidiEvent or no
    ''' events arrived.
    ''' </summary>
    Public Sub ProcessMidiEvents(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal VSTInstrumentMode As Boolean)
        If Not Info.CanDO_receiveVstMidiEvent Then Exit Sub

        Dim inMidiList As New List(Of RawMidiEvent)

        ' Instrument mode merges events from every entry in MidiInputs; effect mode takes only
        ' SingleMidiInput and sends nothing if its request is not Valid.
        If VSTInstrumentMode Then
            For Each curMidiInput As MidiChannel In MidiInputs
                curMidiInput.RequestData(SampleNumber, RequestedSamples)
                inMidiList.AddRange(curMidiInput.RawEvents)
            Next
        Else
            If SingleMidiInput.RequestData(SampleNumber, RequestedSamples) <> MidiDataFlow_ParentClass.RequestDataResult.Valid Then Exit Sub
            inMidiList.AddRange(SingleMidiInput.RawEvents)
        End If

        ' Merged events are put in order using RawMidiEvent's own comparison before they are
        ' numbered.
        inMidiList.Sort()
        If inMidiList.Count <= 0 Then Exit Sub

        Dim Cnt As Int32 = inMidiList.Count - 1
        ' Cnt is an upper bound, so both arrays have exactly inMidiList.Count entries.
        Dim VSTMidiEvents(Cnt) As VstMidiEvent

        Dim EventStructPtr(Cnt) As IntPtr
        Dim EventStructPtr_Ptr As GCHandle
        ' The event array is pinned so the addresses taken below stay fixed while the plug-in
        ' reads them; the handle is freed only after the dispatcher returns.
        EventStructPtr_Ptr = GCHandle.Alloc(VSTMidiEvents, GCHandleType.Pinned)

        For n As Integer = 0 To Cnt
            VSTMidiEvents(n).Init()
            With inMidiList.Item(n)
                VSTMidiEvents(n).midiDataByte1 = .RawData(0)
                VSTMidiEvents(n).midiDataByte2 = .RawData(1)
                VSTMidiEvents(n).midiDataByte3 = .RawData(2)
                VSTMidiEvents(n).midiDataByte4 = 0 'Unused
                ' deltaFrames is the event's offset inside the current block.
                VSTMidiEvents(n).deltaFrames = CInt(.RelativeSamplePos)
            End With
            EventStructPtr(n) = Marshal.UnsafeAddrOfPinnedArrayElement(VSTMidiEvents, n)
        Next

        ' The event list is built as an Int32 count, an Int32 zero, then one pointer per event;
        ' three events on a 64-bit process take 8 + 3 * 8 = 32 bytes.
        Dim VSTEvents As IntPtr = Marshal.AllocHGlobal(8 + (EventStructPtr.Count * IntPtr.Size))
        Marshal.WriteInt32(VSTEvents, 0, EventStructPtr.Count)
        Marshal.WriteInt32(VSTEvents, 4, 0)

        Dim RemapedAddr As New IntPtr(VSTEvents.ToInt64 + 8)

        Marshal.Copy(EventStructPtr, 0, RemapedAddr, EventStructPtr.Count)

        ' The list and the pinned events are released right after this call, so they are valid
        ' only while effProcessEvents runs.
        Dispatcher(AEffectPTR, VstConstants.AEffectXOpcodes.effProcessEvents, 0, CType(0, IntPtr), VSTEvents, 0)
        Marshal.FreeHGlobal(VSTEvents)
        EventStructPtr_Ptr.Free()
    End Sub

    ''' <summary>
    ''' Must be changed from None before Init, which throws otherwise.
    ''' </summary>
    Public workMode As workMode_Enum = workMode_Enum.None

    Public Enum workMode_Enum
        None = 0
        RequestData = 1
        WorkDirectlyWithBuffers = 2
        PresetsPath_Fixed = 3
        ' Channel effects and instruments work on the buffers they are given; an instrument has
        ' no input to request.
        ChannelFX = WorkDirectlyWithBuffers
        Instrument = WorkDirectlyWithBuffers
    End Enum

    Private dbg_InvalidValueWarningDisplayed As Boolean = False

    ''' <summary>
    ''' Runs one block: bypass copy, or MIDI first and then processReplacing from the pinned input
    ''' buffers into the pinned Buffer; returns StartNotCalled unless LoadVST succeeded and Init has
    ''' run since the last Free.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        If (Dispatcher IsNot Nothing) And initialized Then
            ' For an instrument, a second request for the same SampleNumber reuses the Buffer
            ' already rendered instead of running the plug-in again.
            If Info.isInstrument And LastRequestedSample = SampleNumber Then Return RequestDataResult.Valid

            CurSamplePosition = SampleNumber

            If (wByPass) Then
                ' Bypass passes the input through unchanged. An instrument, which has no input,
                ' gives silence from EmptyBuffer, which is never written.
                If InputObj Is Nothing Then
                    Array.Copy(EmptyBuffer, Buffer, EmptyBuffer.Count)
                Else
                    ' In RequestData mode the upstream object is pulled first; in
                    ' WorkDirectlyWithBuffers mode its Buffer is taken as already filled.
                    If workMode = workMode_Enum.RequestData AndAlso InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then Return RequestDataResult.[False]
                    ' Copies both channel blocks: 512 requested samples with two channels copy
                    ' 1024 values.
                    Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
                End If
                LastRequestedSample = SampleNumber
                Return RequestDataResult.Valid
            End If

            ' VB sizes these arrays with an upper bound, giving numInputs + 1 and numOutputs + 1
            ' entries, and at least four inputs for the main and side-chain pairs. Unused entries
            ' stay IntPtr.Zero.
            Dim VSTMain_InputPtr(Math.Max(Info.numInputs, 3)) As IntPtr
            Dim VSTMain_OutputPtr(Info.numOutputs) As IntPtr

            ' MIDI for this block goes to the plug-in before the audio call so the events apply to
            ' the same block.
            If Info.isInstrument OrElse SingleMidiInput IsNot Nothing Then ProcessMidiEvents(SampleNumber, RequestedSamples, Info.isInstrument)

            ' In WorkDirectlyWithBuffers mode the input is not requested; in any other mode
            ' InputObj must be set or this line fails.
            If (workMode = workMode_Enum.WorkDirectlyWithBuffers) OrElse (InputObj.RequestData(SampleNumber, RequestedSamples) = RequestDataResult.Valid) Then
                Dim MainInputPtr As GCHandle
                If InputObj IsNot Nothing Then
                    MainInputPtr = GCHandle.Alloc(InputObj.Buffer, GCHandleType.Pinned)
                    ' Channels are stored back to back, so with 512 samples the left channel
                    ' starts at element 0 and the right at element 512.
                    VSTMain_InputPtr(0) = Marshal.UnsafeAddrOfPinnedArrayElement(InputObj.Buffer, 0)
                    VSTMain_InputPtr(1) = Marshal.UnsafeAddrOfPinnedArrayElement(InputObj.Buffer, RequestedSamples)
                Else
                    If Not Info.isInstrument Then
                        Throw New Exception("VSTFx::RequestData" & vbNewLine & "Input is empty" & vbNewLine & Info.effectName)
                    End If
                End If

                Dim SideChainHndl As GCHandle
                If SideChainInput IsNot Nothing Then
                    ' The side chain is pulled for the same block and its two channels are passed
                    ' as inputs 2 and 3.
                    SideChainInput.RequestData(SampleNumber, RequestedSamples)
                    SideChainHndl = GCHandle.Alloc(SideChainInput.Buffer, GCHandleType.Pinned)
                    VSTMain_InputPtr(2) = Marshal.UnsafeAddrOfPinnedArrayElement(SideChainInput.Buffer, 0)
                    VSTMain_InputPtr(3) = Marshal.UnsafeAddrOfPinnedArrayElement(SideChainInput.Buffer, RequestedSamples)
                End If

                Dim BufferHndl As GCHandle
                BufferHndl = GCHandle.Alloc(Buffer, GCHandleType.Pinned)
                ' Output n points into Buffer at RequestedSamples * n, so the plug-in writes each
                ' channel directly into its block of the result.
                For n As Integer = 0 To Info.numOutputs - 1
                    VSTMain_OutputPtr(n) = Marshal.UnsafeAddrOfPinnedArrayElement(Buffer, RequestedSamples * n)
                Next

                processReplacing(AEffectPTR, VSTMain_InputPtr, VSTMain_OutputPtr, RequestedSamples)

                ' Pins are released only after processReplacing returns, since the plug-in holds
                ' raw pointers into these arrays during the call.
                If MainInputPtr.IsAllocated Then MainInputPtr.Free()
                BufferHndl.Free()
                If SideChainHndl.IsAllocated Then SideChainHndl.Free()

                ' Only the first sample is checked; if it is infinite or NaN, the buffer is
                ' cleared and the warning flag is set once.
                If Single.IsInfinity(Buffer(0)) OrElse Single.IsNaN(Buffer(0)) Then
                    Array.Clear(Buffer, 0, Buffer.GetUpperBound(0))
                    If Not dbg_InvalidValueWarningDisplayed Then
                        dbg_InvalidValueWarningDisplayed = True
                    End If
                End If

                ' A mono plug-in fills only the first block, so it is copied into the second to
                ' give two identical channels.
                If Info.numOutputs = 1 Then
                    Array.Copy(Buffer, 0, Buffer, wBufferSize, RequestedSamples)
                End If

                LastRequestedSample = SampleNumber
                Return RequestDataResult.Valid
            Else
                Return RequestDataResult.[False]
            End If
        Else
            Return RequestDataResult.StartNotCalled
        End If
    End Function

    <System.ComponentModel.Browsable(True)> Public Info As New VST_INFO_Class
    Private ModuleHandle As IntPtr
    Public TmpFilePath As String = System.IO.Path.GetTempFileName
    Public PresetsPath As String = ""

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        If (Dispatcher IsNot Nothing) Then
            CurSamplePosition = StartSampleN
            wSampleRate = EngineSampleRate
            wBufferSize = BufferSize_Samples
            ' Init refuses to run until a work mode is chosen.
            If workMode = workMode_Enum.None Then Throw New Exception("VSTFX::Init" & vbNewLine & "Work mode note set")

            ' In RequestData mode the upstream objects are initialised first; an instrument in
            ' this mode is rejected after they have been.
            If (workMode = workMode_Enum.RequestData) Then
                If Not InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, True) Then
                    Me.ErrorString = "Error starting InputObj"
                    Return False
                End If

                If SideChainInput IsNot Nothing Then
                    If Not SideChainInput.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, True) Then
                        Me.ErrorString = "Error starting SideChainInput"
                        Return False
                    End If
                End If
                If Info.isInstrument Then Throw New Exception("VSTFX::Init" & vbNewLine & "Work mode (RequestData) used with VST Instrument" & vbNewLine & Info.effectName)
            End If

            ' One block per plug-in output, but never fewer than two; ReDim takes an upper bound,
            ' so 512 samples and one output give 1024 and an array of 1025 elements.
            Dim BufferSize As Integer = BufferSize_Samples * Info.numOutputs
            If Info.numOutputs < 2 Then BufferSize = BufferSize_Samples * 2

            ReDim Buffer(BufferSize)
            ReDim EmptyBuffer(BufferSize)

            ' effOpen is sent once, then processing is stopped and the plug-in switched off so
            ' sample rate and block size are set while it is inactive; Start switches it back on.
            EffOpen()

            stopProcess()
            Suspend()

            Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effSetSampleRate, 0, CType(EngineSampleRate, IntPtr), Nothing, 0)
            Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effSetBlockSize, 0, CType(BufferSize_Samples, IntPtr), Nothing, 0)

            ' Copies the delay from the AEffect copy taken in LoadVST into Info.
            Info.initialDelay = AEffect.initialDelay

            initialized = True

            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Resets LastRequestedSample so the instrument reuse check cannot match the first block, then
    ''' switches the plug-in on and starts processing, the reverse of Stop's order.
    ''' </summary>
    Public Overrides Function Start() As Boolean
        If (Me.Dispatcher IsNot Nothing) Then
            LastRequestedSample = -1
            [Resume]()
            startProcess()
            Return True
        End If
        Return False
    End Function

    Private Sub EffOpen()
        If (Not EffOpen_Called) Then
            Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effOpen, 0, 0, Nothing, 0)
            EffOpen_Called = True
        End If
    End Sub

    Public Overrides Function [Stop]() As Boolean
        If (Dispatcher IsNot Nothing) Then
            stopProcess()
            Suspend()
        End If
    End Function

    ''' <summary>
    ''' Reading this property creates and shows the editor if it does not exist yet.
    ''' </summary>
    Public ReadOnly Property EditorForm As System.Windows.Forms.Form
        Get
            If wEditorForm Is Nothing Then
                ShowEditor(Nothing, Nothing)
            End If
            Return wEditorForm
        End Get
    End Property
    Public Sub ShowEditor()
        ShowEditor(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Creates the holder form once per object, sized to the plug-in's editor rectangle plus the
    ''' toolbar, or with a generated control panel when the plug-in has no editor of its own; later
    ''' calls only show and raise it.
    ''' </summary>
    Public Overridable Sub ShowEditor(ByVal Owner As IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        If Dispatcher Is Nothing Then Exit Sub

        If DisplayName = "" Then
        End If

        Dim AfterCreatedEditor As Boolean = False
        If wEditorForm Is Nothing Then
            wEditorForm = New frmVSTHolder
            wEditorForm.VST = Me
            wEditorForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False
            If Info.HasEditor Then
                wEditorForm.ClientSize = New System.Drawing.Size(Info.editorWidth, Info.editorHeight + wEditorForm.ToolStrip1.Height)
            Else
                wEditorForm.CreateGUI(Me)
            End If
            wEditorForm.Text = DisplayName
            If OwnerForm IsNot Nothing Then
                ' Centres the form on its owner: an owner at Left 100 with Width 800 and a form
                ' 400 wide gives Left = 100 + 400 - 200 = 300.
                wEditorForm.Left = CInt(OwnerForm.Left + (OwnerForm.Width / 2.0) - (wEditorForm.Width / 2.0))
                wEditorForm.Top = CInt(OwnerForm.Top + (OwnerForm.Height / 2.0) - (wEditorForm.Height / 2.0))
            End If
            If Bypass Then wEditorForm.btnBypass.Checked = True
            AfterCreatedEditor = True
        End If
        If Not wEditorForm.Visible Then
            If Owner IsNot Nothing Then
                wEditorForm.Show(Owner)
            Else
                wEditorForm.Show()
            End If
        End If
        wEditorForm.BringToFront()

        ' effEditOpen is sent only after the form is shown, so the container's window handle
        ' exists; the plug-in draws its editor inside that control, and the idle timer starts with
        ' it.
        If AfterCreatedEditor Then
            Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effEditOpen, 0, 0, wEditorForm.CtrlContainer1.Handle, 0)
            EditorTimer.Start()
        End If
    End Sub
    ''' <summary>
    ''' Stops idling and tells the plug-in its editor window is going away, except for internal
    ''' effects.
    ''' </summary>
    Private Sub wEditorForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles wEditorForm.FormClosing
        If Not InternalEffect Then
            EditorTimer.Stop()
            Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effEditClose, 0, 0, Nothing, 0)
        End If
    End Sub

#Region " EditorTimer "
    ''' <summary>
    ''' System.Windows.Forms.Timer runs this on the UI thread, so it never overlaps Free.
    ''' </summary>
    Private Sub EditorTimerPROC()
        ' Sends effEditIdle every tick, and effIdle too when the plug-in asked for it through
        ' audioMasterNeedIdle.
        Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effEditIdle, 0, 0, Nothing, 0)
        If Call_effIdle Then
            Dispatcher(AEffectPTR, VstConstants.AEffectXOpcodes.DEPRECATED_effIdle, 0, 0, Nothing, 0)
        End If
    End Sub
#End Region


    Private Freed As Boolean = False
    Public EffectType As VST_FX_Type = VST_FX_Type.Misc_FX
    ''' <summary>
    ''' Returns the difference of the two enum positions: Gate (0) against Reverb (8) gives -8, so
    ''' Gate sorts first.
    ''' </summary>
    Public Function CompareTo(ByVal other As VSTFx) As Integer Implements IComparable(Of VSTFx).CompareTo
        Return CType(Me.EffectType, Integer) - CType(other.EffectType, Integer)
    End Function

    ''' <summary>
    ''' MIDI source for effect mode; when set, RequestData_Internal forwards MIDI even for plug-ins
    ''' that are not instruments.
    ''' </summary>
    Public SingleMidiInput As MidiDataFlow_ParentClass

#Region "Current Program"
    Public Overridable ReadOnly Property Program_Count As Integer
        Get
            Return Info.numPrograms
        End Get
    End Property
    Public Overridable Sub Program_SetProgram(ByVal Index As Integer)
        ' The program number is passed both as index and as value.
        Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effSetProgram, Index, CType(Index, IntPtr), Nothing, 0.0F)
    End Sub

    Public Overridable ReadOnly Property Program_CurrentProgramIndex As Integer
        Get
            Return CInt(Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effGetProgram, 0, CType(0, IntPtr), CType(0, IntPtr), 0.0F))
        End Get
    End Property

    Public Overridable ReadOnly Property Program_TotalParams As Integer
        Get
            Return Info.numParams
        End Get
    End Property
    ''' <summary>
    ''' Default property, so obj(i) reads parameter i straight from the plug-in's getParameter
    ''' function.
    ''' </summary>
    Default Public Overridable ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
        Get
            Return GetParameterProc(AEffectPTR, Index)
        End Get
    End Property
    Public Overridable ReadOnly Property Program_GetProgramName(ByVal Index As Integer) As String
        Get
            Dim Res As String
            ' Reads the name of any program by index without switching to it.
            Dispatcher_ToString(VstConstants.AEffectXOpcodes.effGetProgramNameIndexed, Index, 0, Res, 0)
            Return Res
        End Get
    End Property
    Public Overridable ReadOnly Property Program_GetCurrentProgramName As String
        Get
            Dim Res As String
            Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetProgramName, 0, 0, Res, 0)
            Return Res
        End Get
    End Property
    Public Overridable Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        ' The Double is narrowed to Single before reaching the plug-in.
        SetParameterProc(AEffectPTR, Index, CSng(Param))
    End Sub
    Public Overridable ReadOnly Property Program_GetParamName(ByVal Index As Integer) As String
        Get
            Dim Result As String
            Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetParamName, Index, 0, Result, 0)
            Return pvClearString(Result)
        End Get
    End Property

    Public Overridable ReadOnly Property Program_GetParamLabel(ByVal Index As Integer) As String
        Get
            Dim Result As String
            Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetParamLabel, Index, 0, Result, 0)
            Return pvClearString(Result)
        End Get
    End Property
    ''' <summary>
    ''' Trim removes leading and trailing spaces only.
    ''' </summary>
    Private Function pvClearString(ByVal str As String) As String
        str = Trim(str)
        Return str
    End Function
    Public Overridable ReadOnly Property Program_GetParamDisplay(ByVal Index As Integer) As String
        Get
            Dim Result As String
            Dispatcher_ToString(VstConstants.AEffectOpcodes.effGetParamDisplay, Index, 0, Result, 0)
            Return pvClearString(Result)
        End Get
    End Property
    Private ChangingProgram As Boolean
    ''' <summary>
    ''' When the plug-in answers 1, enters the monitor on SyncLockOBJ, so code that locks that
    ''' object waits until Program_EndSetProgram exits it; End must run on the same thread.
    ''' </summary>
    Public Overridable Function Program_BeginSetProgram() As Boolean
        If Dispatcher(AEffectPTR, VstConstants.AEffectXOpcodes.effBeginSetProgram, 0, CType(0, IntPtr), CType(0, IntPtr), 0) = CType(1, IntPtr) Then
            ChangingProgram = True
            Monitor.Enter(SyncLockOBJ)
        Else
            ChangingProgram = False
        End If

    End Function
    Public Overridable Sub Program_EndSetProgram()
        Dispatcher(AEffectPTR, VstConstants.AEffectXOpcodes.effEndSetProgram, 0, CType(0, IntPtr), CType(0, IntPtr), 0)
        If ChangingProgram Then
            Monitor.Exit(SyncLockOBJ)
            ChangingProgram = False
        End If
    End Sub
    ''' <summary>
    ''' Chunk plug-ins store "Chunk01", an Int32 byte count and the chunk bytes; all others store
    ''' "Params01", the parameter count and the parameter values as Single.
    ''' </summary>
    Public Overridable Function Program_SaveToFile(ByVal FilePath As String) As Boolean
        If Not System.IO.File.Exists(FilePath) Then
            Dim Fl As Integer = FreeFile()
            FileOpen(Fl, FilePath, OpenMode.Output, OpenAccess.Write)
            FileClose(Fl)
        End If

        If Info.usesProgramChunks Then
            Const ChunkStr As String = "Chunk01"
            Dim n As Integer
            Dim i As Integer

            n = FreeFile()
            FileOpen(n, FilePath, OpenMode.Binary, OpenAccess.Write)
            Dim dataPtr As IntPtr
            dataPtr = Marshal.AllocHGlobal(1000000)
            Dim dataPtrTmp As Long = dataPtr.ToInt64
            ' Index 1 asks the plug-in for the current program only; the return value is the
            ' chunk's size in bytes.
            i = CInt(Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effGetChunk, 1, 0, dataPtr, 0))

            ' Record number -1 writes at the current file position, so the header, size and bytes
            ' follow one another.
            FilePut(n, ChunkStr, CLng(-1), False)

            FilePut(n, i, CLng(-1))
            If i > 0 Then
                Dim val(i + 2) As Byte
                ' effGetChunk writes the address of the plug-in's own chunk into the host buffer.
                Marshal.Copy(Marshal.ReadIntPtr(dataPtr), val, 0, i)
                FilePut(n, val, CLng(-1), False, False)
            End If

            If dataPtr.ToInt64 = dataPtrTmp Then
                Marshal.FreeHGlobal(dataPtr)
            End If

            FileClose(n)
            Return True
        Else
            Dim TestData(Info.numParams) As Single
            Const ParamsStr As String = "Params01"

            ' Reads every parameter through the default property into the array written below.
            For i As Integer = 0 To Info.numParams - 1
                TestData(i) = Me.Program_GetParamValue(i)
            Next

            Dim n As Integer = FreeFile()
            FileOpen(n, FilePath, OpenMode.Binary, OpenAccess.Write)
            FilePut(n, ParamsStr, 1, False)
            FilePut(n, Info.numParams)
            FilePut(n, TestData, , False, False)
            FileClose(n)
            Return True
        End If
    End Function

    Public Overridable Function Program_LoadFromFile(ByVal FilePath As String) As Boolean
        If Not System.IO.File.Exists(FilePath) Then
            Return False
        End If
        Dim n As Integer = FreeFile()

        If Info.usesProgramChunks Then
            Dim prog() As Byte
            Const ChunkStr As String = "Chunk01"
            Dim Header As String = ChunkStr
            FileOpen(n, FilePath, OpenMode.Binary, OpenAccess.Read)
            ' Header starts as "Chunk01", so FileGet reads exactly that many characters from the
            ' start of the file for comparison.
            FileGet(n, Header, 1)

            If Header <> ChunkStr Then
                FileClose(n)
                Return False
            End If

            Dim size As Integer
            FileGet(n, size)

            ' Rejects sizes below 1 or larger than the bytes left after the size field: with LOF
            ' 1000 and Seek 12, 989 is accepted and 990 is not.
            If size < 1 OrElse CLng(size) > (LOF(n) - Seek(n) + 1) Then
                FileClose(n)
                Return False
            End If

            ReDim prog(size + 2)
            FileGet(n, prog, , False, False)
            Dim progPtr As IntPtr

            ' Only size bytes are copied to unmanaged memory, which stays allocated until
            ' effSetChunk has returned.
            progPtr = Marshal.AllocHGlobal(size)
            Marshal.Copy(prog, 0, progPtr, size)

            ' The chunk is applied between begin and end of program change so the plug-in and
            ' SyncLockOBJ see it as one change.
            Me.Program_BeginSetProgram()
            Dispatcher(AEffectPTR, VstConstants.AEffectOpcodes.effSetChunk, 1, CType(size, IntPtr), progPtr, 0)
            Me.Program_EndSetProgram()
            Marshal.FreeHGlobal(progPtr)
            FileClose(n)
        Else
            Const ParamsStr As String = "Params01"
            FileOpen(n, FilePath, OpenMode.Binary, OpenAccess.Read)
            Dim str As String = ParamsStr
            FileGet(n, str, 1)

            If str <> ParamsStr Then
                FileClose(n)
                Return False
            End If
            Dim ParamsCount As Integer
            FileGet(n, ParamsCount)
            ' A file whose parameter count differs from the plug-in's is rejected before any value
            ' is applied.
            If ParamsCount <> Info.numParams Then
                FileClose(n)
                Return False
            End If
            Dim TestData(Info.numParams) As Single
            FileGet(n, TestData, , False, False)
            Me.Program_BeginSetProgram()
            For i As Integer = 0 To Info.numParams - 1
                Program_SetParameter(i, TestData(i))
            Next
            Me.Program_EndSetProgram()
            FileClose(n)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Negative results are errors or cases that cannot be compared; Identical is an alias of
    ''' Equal.
    ''' </summary>
    Public Enum ComparePrograms_Result As Int32
        FileDoesNotExists = -3
        ErrorInFile = -2
        ProgramInChunkFormat = -1
        NotEqual = 0
        Equal = 1
        Identical = Equal
    End Enum

    ''' <summary>
    ''' Compares the VST save file with the current VST params 
    ''' </summary>
    ''' <param name="ParamsFile">Path of the params file</param>
    ''' <param name="Tolerance">(optional, default 0.1) Tolerance to compare the floats values</param>
    Public Function ComparePrograms(ByVal ParamsFile As String, Optional ByVal Tolerance As Double = 0.1) As ComparePrograms_Result
        ' Programs stored as chunks cannot be compared value by value.
        If Info.usesProgramChunks Then Return ComparePrograms_Result.ProgramInChunkFormat

        If Not System.IO.File.Exists(ParamsFile) Then Return ComparePrograms_Result.FileDoesNotExists

        Dim n As Integer = FreeFile()
        Const ParamsStr As String = "Params01"
        FileOpen(n, ParamsFile, OpenMode.Binary, OpenAccess.Read)
        Dim str As String = ParamsStr
        FileGet(n, str, 1)
        If str <> ParamsStr Then
            FileClose(n)
            Return ComparePrograms_Result.ErrorInFile
        End If

        Dim ParamsCount As Integer
        FileGet(n, ParamsCount)
        If ParamsCount <> Info.numParams Then
            FileClose(n)
            Return ComparePrograms_Result.ErrorInFile
        End If

        Dim TestData(Info.numParams) As Single
        FileGet(n, TestData, , False, False)

        Dim HighVal, MinVal As Double

        For i As Integer = 0 To Info.numParams - 1
            ' The tolerance is relative to the current value: 0.5 with 0.1 accepts stored values
            ' from 0.45 to 0.55, while a current value of 0 accepts only exactly 0.
            MinVal = Me.Program_GetParamValue(i) * (1 - Tolerance)
            HighVal = Me.Program_GetParamValue(i) * (1 + Tolerance)

            ' The first parameter outside its range ends the comparison with NotEqual.
            If ((TestData(i) >= MinVal) AndAlso (TestData(i) <= HighVal)) = False Then
                FileClose(n)
                Return ComparePrograms_Result.NotEqual
            End If
        Next
        FileClose(n)
        Return ComparePrograms_Result.Equal
    End Function

#End Region

End Class
