''' <summary>
''' Mirrors the numeric codes and record layouts of the native VST plug-in interface so managed code
''' can exchange them with a loaded plug-in. Host-to-plug-in codes come from AEffectOpcodes and then
''' AEffectXOpcodes, and plug-in-to-host codes from AudioMasterOpcodes and then AudioMasterOpcodesX.
''' The flag enums give bit masks for AEffect.flags and VstTimeInfo.flags, and the structures give
''' field layouts for marshalling. Nothing here holds state, so every value and field order must
''' match the native side exactly.
''' </summary>
Public Class VstConstants

    Public Const kVstVersion As Integer = 2400
    Public Const kVstMidiType As Integer = 1

    ''' <summary>
    ''' Single-bit masks for AEffect.flags: test them with And and combine them with Or. For
    ''' example, editor plus replacing plus synth gives 1 + 16 + 256 = 273; bits with no member here
    ''' may still be set.
    ''' </summary>
    Public Enum VstAEffectFlags
        effFlagsHasEditor = 1 << 0
        effFlagsCanReplacing = 1 << 4
        effFlagsProgramChunks = 1 << 5
        effFlagsIsSynth = 1 << 8
        effFlagsNoSoundInStop = 1 << 9
        effFlagsCanDoubleReplacing = 1 << 12
    End Enum

    ''' <summary>
    ''' Masks for VstTimeInfo.flags, with transport and automation state in the low byte and
    ''' field-validity bits from bit 8 up. For example, playing with the PPQ position and tempo
    ''' valid is 2 + 512 + 1024 = 1538.
    ''' </summary>
    Public Enum VstTimeInfoFlags
        kVstTransportChanged = 1 << 0
        kVstTransportPlaying = 1 << 1
        kVstTransportCycleActive = 1 << 2
        kVstTransportRecording = 1 << 3
        kVstAutomationWriting = 1 << 6
        kVstAutomationReading = 1 << 7
        kVstNanosValid = 1 << 8
        kVstPpqPosValid = 1 << 9
        kVstTempoValid = 1 << 10
        kVstBarsValid = 1 << 11
        kVstCyclePosValid = 1 << 12
        kVstTimeSigValid = 1 << 13
        kVstSmpteValid = 1 << 14
        kVstClockValid = 1 << 15
    End Enum

    ''' <summary>
    ''' Members without a value count on from the previous one, so audioMasterVersion is 1,
    ''' CurrentId 2 and Idle 3. Inserting or reordering a member changes the code sent for every
    ''' later one.
    ''' </summary>
    Public Enum AudioMasterOpcodes
        audioMasterAutomate = 0
        audioMasterVersion
        audioMasterCurrentId
        audioMasterIdle
        audioMasterNeedIdle = 14
    End Enum

    ''' <summary>
    ''' Counts on from 6: audioMasterGetTime is 7, audioMasterGetSampleRate 16, audioMasterCanDo 37
    ''' and the last member 49. The deprecated NeedIdle entry lands on 14, the same value as
    ''' audioMasterNeedIdle above.
    ''' </summary>
    Public Enum AudioMasterOpcodesX

        DECLARE_VST_DEPRECATED_audioMasterWantMidi = 6
        audioMasterGetTime
        audioMasterProcessEvents
        DECLARE_VST_DEPRECATED_audioMasterSetTime
        DECLARE_VST_DEPRECATED_audioMasterTempoAt
        DECLARE_VST_DEPRECATED_audioMasterGetNumAutomatableParameters
        DECLARE_VST_DEPRECATED_audioMasterGetParameterQuantization
        audioMasterIOChanged
        DECLARE_VST_DEPRECATED_audioMasterNeedIdle
        audioMasterSizeWindow
        audioMasterGetSampleRate
        audioMasterGetBlockSize
        audioMasterGetInputLatency
        audioMasterGetOutputLatency
        DECLARE_VST_DEPRECATED_audioMasterGetPreviousPlug
        DECLARE_VST_DEPRECATED_audioMasterGetNextPlug
        DECLARE_VST_DEPRECATED_audioMasterWillReplaceOrAccumulate
        audioMasterGetCurrentProcessLevel
        audioMasterGetAutomationState
      audioMasterOfflineStart
      audioMasterOfflineRead
      audioMasterOfflineWrite
      audioMasterOfflineGetCurrentPass
      audioMasterOfflineGetCurrentMetaPass
      DECLARE_VST_DEPRECATED_audioMasterSetOutputSampleRate
      DECLARE_VST_DEPRECATED_audioMasterGetOutputSpeakerArrangement
      audioMasterGetVendorString
      audioMasterGetProductString
      audioMasterGetVendorVersion
      audioMasterVendorSpecific
      DECLARE_VST_DEPRECATED_audioMasterSetIcon
      audioMasterCanDo
      audioMasterGetLanguage
      DECLARE_VST_DEPRECATED_audioMasterOpenWindow
      DECLARE_VST_DEPRECATED_audioMasterCloseWindow
      audioMasterGetDirectory
      audioMasterUpdateDisplay
      audioMasterBeginEdit
      audioMasterEndEdit
      audioMasterOpenFileSelector
      audioMasterCloseFileSelector
      DECLARE_VST_DEPRECATED_audioMasterEditFile
      DECLARE_VST_DEPRECATED_audioMasterGetChunkFile
      DECLARE_VST_DEPRECATED_audioMasterGetInputSpeakerArrangement
    End Enum

    ''' <summary>
    ''' Numbered 0 to 25 purely by position, so effSetSampleRate is 10, effEditOpen 14 and
    ''' effGetChunk 23. Removing a deprecated entry would shift every later code.
    ''' </summary>
    Public Enum AEffectOpcodes
        effOpen = 0
      effClose
      effSetProgram
      effGetProgram
      effSetProgramName
      effGetProgramName
      effGetParamLabel
      effGetParamDisplay
      effGetParamName
      DEPRECATED_effGetVu
      effSetSampleRate
      effSetBlockSize
      effMainsChanged
      effEditGetRect
      effEditOpen
      effEditClose
      DEPRECATED_effEditDraw
      DEPRECATED_effEditMouse
      DEPRECATED_effEditKey
      effEditIdle
      DEPRECATED_effEditTop
      DEPRECATED_effEditSleep
      DEPRECATED_effIdentify
      effGetChunk
      effSetChunk
      effNumOpcodes
    End Enum

    ''' <summary>
    ''' Starts at 25, which is the value of effNumOpcodes, so the two enums form one continuous
    ''' range. Counting on gives effCanDo 51, effGetVstVersion 58 and effGetNumMidiOutputChannels
    ''' 79.
    ''' </summary>
    Public Enum AEffectXOpcodes
        effProcessEvents = 25
      effCanBeAutomated
      effString2Parameter
      DEPRECATED_effGetNumProgramCategories
      effGetProgramNameIndexed
      DEPRECATED_effCopyProgram
      DEPRECATED_effConnectInput
      DEPRECATED_effConnectOutput
      effGetInputProperties
      effGetOutputProperties
      effGetPlugCategory
      DEPRECATED_effGetCurrentPosition
      DEPRECATED_effGetDestinationBuffer
      effOfflineNotify
      effOfflinePrepare
      effOfflineRun
      effProcessVarIo
      effSetSpeakerArrangement
      DEPRECATED_effSetBlockSizeAndSampleRate
      effSetBypass
      effGetEffectName
      DEPRECATED_effGetErrorText
      effGetVendorString
      effGetProductString
      effGetVendorVersion
      effVendorSpecific
      effCanDo
      effGetTailSize
      DEPRECATED_effIdle
      DEPRECATED_effGetIcon
      DEPRECATED_effSetViewPosition
      effGetParameterProperties
      DEPRECATED_effKeysRequired
      effGetVstVersion
      'VST 2.1 extension opcodes. Only supported by some hosts in many cases (eg. effKeysRequired is hardcoded in too many hosts to be useful).
      effEditKeyDown
      effEditKeyUp
      effSetEditKnobMode
      effGetMidiProgramName
      effGetCurrentMidiProgram
      effGetMidiProgramCategory
      effHasMidiProgramsChanged
      effGetMidiKeyName
      'VST 2.3 extension opcodes:
      effBeginSetProgram
      effEndSetProgram
      effGetSpeakerArrangement
      effShellGetNextPlugin
      effStartProcess
      effStopProcess
      effSetTotalSampleToProcess
      effSetPanLaw
      effBeginLoadBank
      effBeginLoadProgram
      effSetProcessPrecision
      effGetNumMidiInputChannels
      effGetNumMidiOutputChannels
    End Enum

    'VST Structures

    Public Structure VstTimeInfo

        ''' <summary>
        ''' With no StructLayout attribute, the default sequential layout applies: eight Doubles
        ''' first, then six Integers. The flags field says which of them hold meaningful values.
        ''' </summary>
        Public samplePos As Double
        Public sampleRate As Double
        Public nanoSeconds As Double
        Public ppqPos As Double
        Public tempo As Double
        Public barStartPos As Double
        Public cycleStartPos As Double
        Public cycleEndPos As Double
        Public timeSigNumerator As Integer
        Public timeSigDenominator As Integer
        Public smpteOffset As Integer
        Public smpteFrameRate As Integer
        Public samplesToNextClock As Integer
        Public flags As Integer

    End Structure

    Public Structure AEffect
        ''' <summary>
        ''' Sequential layout with IntPtr for every pointer, so offsets after magic differ between
        ''' 32- and 64-bit processes. The function fields are raw addresses that must be turned into
        ''' delegates before calling, and retyping or reordering any field misaligns every later
        ''' one.
        ''' </summary>
        Public magic As Integer
        Public dispatcher As IntPtr
        Public process As IntPtr
        Public setParameter As IntPtr
        Public getParameter As IntPtr
        Public numPrograms As Integer
        Public numParams As Integer
        Public numInputs As Integer
        Public numOutputs As Integer
        Public flags As Integer
        Public resvd1 As IntPtr
        Public resvd2 As IntPtr
        Public initialDelay As Integer
        Public DEPRECATED_realQualities As Integer
        Public DEPRECATED_offQualities As Integer
        Public DEPRECATED_ioRatio As Single
        Public obj As IntPtr
        Public user As IntPtr
        Public uniqueID As Integer
        Public version As Integer
        Public processReplacing As IntPtr
        Public processDoubleReplacing As IntPtr

    End Structure

    ''' <summary>
    ''' Explicit offsets pack four 16-bit values into 8 bytes in the order top, left, bottom, right.
    ''' For example, bottom 300 and right 400 with top and left 0 give a 400 by 300 area.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Explicit)> _
  Public Structure ERect
        <Runtime.InteropServices.FieldOffset(0)> Public top As Int16
        <Runtime.InteropServices.FieldOffset(2)> Public left As Int16
        <Runtime.InteropServices.FieldOffset(4)> Public bottom As Int16
        <Runtime.InteropServices.FieldOffset(6)> Public right As Int16
    End Structure

    ''' <summary>
    ''' Declared without As, so its type is inferred from the literal as Integer, the same type as
    ''' AEffect.magic.
    ''' </summary>
    Public Const kEffectMagic = 1450406992

End Class
