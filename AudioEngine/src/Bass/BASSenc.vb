' Declares the constants, a format structure and the entry points of the BASS encoding add-on.
' Most calls are Declare statements that go straight into bassenc.dll. Three wrappers,
' BASS_Encode_GetVersion, BASS_Encode_Stop and BASS_Encode_StartACMFile, forward to BassEncModule
' instead. Handles, buffer addresses, callback addresses and user data all travel as 32-bit
' Integer values, so callers pass raw addresses, not managed arrays or delegates.
Imports System.Runtime.InteropServices

Namespace Bass
Friend Module BASSenc

	''' <summary>
	''' Error codes the add-on can report; the ACM and cast codes start at 2000 and 2100.
	''' </summary>
	Public Const BASS_ERROR_ACM_CANCEL As Short = 2000
	Public Const BASS_ERROR_CAST_DENIED As Short = 2100 ' connection to the cast server is denied
	''' <summary>
	''' Identifiers for the encoder's global configuration options; the cast options start at
	''' &amp;H10310.
	''' </summary>
	Public Const BASS_CONFIG_ENCODE_PRIORITY As Integer = &H10300
	Public Const BASS_CONFIG_ENCODE_QUEUE As Integer = &H10301
	Public Const BASS_CONFIG_ENCODE_CAST_TIMEOUT As Integer = &H10310
	Public Const BASS_CONFIG_ENCODE_CAST_PROXY As Integer = &H10311
	''' <summary>
	''' Encoder flags are bits combined with Or. The FP_ values form one field rather than separate
	''' bits, since &amp;H6 for 24-bit equals &amp;H2 Or &amp;H4. Pick only one of them, or two
	''' settings merge into another.
	''' </summary>
	Public Const BASS_ENCODE_NOHEAD As Short = &H1
	Public Const BASS_ENCODE_FP_8BIT As Short = &H2
	Public Const BASS_ENCODE_FP_16BIT As Short = &H4
	Public Const BASS_ENCODE_FP_24BIT As Short = &H6
	Public Const BASS_ENCODE_FP_32BIT As Short = &H8
	Public Const BASS_ENCODE_BIGEND As Short = &H10
	Public Const BASS_ENCODE_PAUSE As Short = &H20
	Public Const BASS_ENCODE_PCM As Short = &H40
	Public Const BASS_ENCODE_RF64 As Short = &H80
	Public Const BASS_ENCODE_MONO As Short = &H100
	Public Const BASS_ENCODE_QUEUE As Short = &H200
	''' <summary>
	''' These are declared Integer because a Short tops out at &amp;H7FFF, so &amp;H40000 would not
	''' fit. The Short flags above widen into the Integer flags parameter with no change in value.
	''' </summary>
	Public Const BASS_ENCODE_CAST_NOLIMIT As Integer = &H1000
	Public Const BASS_ENCODE_LIMIT As Integer = &H2000
	Public Const BASS_ENCODE_AUTOFREE As Integer = &H40000
	''' <summary>
	''' Bit flags for ACM format selection, combined with Or.
	''' </summary>
	Public Const BASS_ACM_DEFAULT As Short = &H1
	Public Const BASS_ACM_RATE As Short = &H2
	Public Const BASS_ACM_CHANS As Short = &H4
	Public Const BASS_ACM_SUGGEST As Short = &H8
	''' <summary>
	''' Selector values for the count argument of BASS_Encode_GetCount, numbered 0 to 5.
	''' </summary>
	Public Const BASS_ENCODE_COUNT_IN As Short = 0
	Public Const BASS_ENCODE_COUNT_OUT As Short = 1
	Public Const BASS_ENCODE_COUNT_CAST As Short = 2
	Public Const BASS_ENCODE_COUNT_QUEUE As Short = 3
	Public Const BASS_ENCODE_COUNT_QUEUE_LIMIT As Short = 4
	Public Const BASS_ENCODE_COUNT_QUEUE_FAIL As Short = 5
	''' <summary>
	''' MIME type strings passed as the content argument of BASS_Encode_CastInit.
	''' </summary>
	Public Const BASS_ENCODE_TYPE_MP3 As String = "audio/mpeg"
    Public Const BASS_ENCODE_TYPE_OGG As String = "application/ogg"
	Public Const BASS_ENCODE_TYPE_AAC As String = "audio/aacp"
	''' <summary>
	''' Values for the stype argument of BASS_Encode_CastGetStats.
	''' </summary>
	Public Const BASS_ENCODE_STATS_SHOUT As Short = 0
	Public Const BASS_ENCODE_STATS_ICE As Short = 1
	Public Const BASS_ENCODE_STATS_ICESERV As Short = 2
	''' <summary>
	''' Notification status codes; the two at &amp;H10000 and above need Integer for the same reason
	''' as the flags earlier.
	''' </summary>
	Public Const BASS_ENCODE_NOTIFY_ENCODER As Short = 1
	Public Const BASS_ENCODE_NOTIFY_CAST As Short = 2
	Public Const BASS_ENCODE_NOTIFY_CAST_TIMEOUT As Integer = &H10000
	Public Const BASS_ENCODE_NOTIFY_QUEUE_FULL As Integer = &H10001
	''' <summary>
	''' Flag for the flags argument of BASS_Encode_ServerInit.
	''' </summary>
	Public Const BASS_ENCODE_SERVER_NOHTTP As Short = &H1
	''' <summary>
	''' Sequential layout keeps the fields in declaration order, matching the Windows WAVEFORMATEX
	''' layout: format tag, channels, rate, byte rate, block align, bits, extra size.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure WAVEFORMATEX
		Public wCompFormatTag As Short
		Public nChannels As Short
		Public nSamplesPerSec As Integer
		Public nAvgBytesPerSec As Integer
		Public nBlockAlign As Short
		Public wBitsPerSample As Short
		Public cbSize As Short
	End Structure
	Public Sub ENCODEPROC(ByVal handle As Integer, ByVal channel As Integer, ByVal buffer As Integer, ByVal length As Integer, ByVal user As Integer)
    End Sub
	Public Function ENCODECLIENTPROC(ByVal handle As Integer, ByVal connect As Integer, ByVal client As Integer, ByVal headers As Integer, ByVal user As Integer) As Integer

    End Function
    Public Sub ENCODENOTIFYPROC(ByVal handle As Integer, ByVal status As Integer, ByVal user As Integer)
    End Sub

	''' <summary>
	''' Goes through BassEncModule rather than a direct Declare into the DLL.
	''' </summary>
	Public Function BASS_Encode_GetVersion() As Integer
		Return BassEncModule.BASS_Encode_GetVersion()
	End Function

	''' <summary>
	''' A Declare with no Ansi or Unicode modifier marshals String arguments as ANSI. This applies
	''' to cmdline here and to the cast and server strings below.
	''' </summary>
	Public Declare Function BASS_Encode_Start Lib "bassenc.dll" (ByVal chan As Integer, ByVal cmdline As String, ByVal flags As Integer, ByVal proc As Integer, ByVal user As Integer) As Integer
	Public Declare Function BASS_Encode_StartLimit Lib "bassenc.dll" (ByVal chan As Integer, ByVal cmdline As String, ByVal flags As Integer, ByVal proc As Integer, ByVal user As Integer, ByVal limit As Integer) As Integer
	Public Declare Function BASS_Encode_AddChunk Lib "bassenc.dll" (ByVal handle As Integer, ByVal id As String, ByVal buffer As Integer, ByVal length As Integer) As Integer
	Public Declare Function BASS_Encode_IsActive Lib "bassenc.dll" (ByVal chan As Integer) As Integer
	''' <summary>
	''' Forwards to BassEncModule, like the version call.
	''' </summary>
	Public Function BASS_Encode_Stop(ByVal chan As Integer) As Integer
		Return BassEncModule.BASS_Encode_Stop(chan)
	End Function
	Public Declare Function BASS_Encode_SetPaused Lib "bassenc.dll" (ByVal chan As Integer, ByVal paused As Integer) As Integer
	Public Declare Function BASS_Encode_Write Lib "bassenc.dll" (ByVal handle As Integer, ByVal buffer As Integer, ByVal length As Integer) As Integer
	Public Declare Function BASS_Encode_SetNotify Lib "bassenc.dll" (ByVal handle As Integer, ByVal proc As Integer, ByVal user As Integer) As Integer
	Public Declare Function BASS_Encode_GetCount Lib "bassenc.dll" (ByVal handle As Integer, ByVal count As Integer) As Integer
	Public Declare Function BASS_Encode_SetChannel Lib "bassenc.dll" (ByVal handle As Integer, ByVal channel As Integer) As Integer
	Public Declare Function BASS_Encode_GetChannel Lib "bassenc.dll" (ByVal handle As Integer) As Integer
	''' <summary>
	''' Passes only four fields of form to BassEncModule: tag, channels, sample rate and bits per
	''' sample. nAvgBytesPerSec, nBlockAlign and cbSize are not used, and form is not written back
	''' despite ByRef.
	''' </summary>
	Public Function BASS_Encode_StartACMFile(ByVal chan As Integer, ByRef form As WAVEFORMATEX, ByVal flags As Integer, ByVal filename As String) As Integer
		Return BassEncModule.BASS_Encode_StartACMFile(chan, form.wCompFormatTag, form.nChannels, form.nSamplesPerSec, form.wBitsPerSample, flags, filename)
	End Function
	Public Declare Function BASS_Encode_CastInit Lib "bassenc.dll" (ByVal handle As Integer, ByVal server As String, ByVal pass As String, ByVal content As String, ByVal name As String, ByVal url As String, ByVal genre As String, ByVal desc As String, ByVal headers As String, ByVal bitrate As Integer, ByVal pub As Integer) As Integer
	Public Declare Function BASS_Encode_CastSetTitle Lib "bassenc.dll" (ByVal handle As Integer, ByVal title As String, ByVal url As String) As Integer
	Public Declare Function BASS_Encode_CastGetStats Lib "bassenc.dll" (ByVal handle As Integer, ByVal stype As Integer, ByVal pass As String) As Integer
	Public Declare Function BASS_Encode_ServerInit Lib "bassenc.dll" (ByVal handle As Integer, ByVal port As String, ByVal buffer As Integer, ByVal burst As Integer, ByVal flags As Integer, ByVal proc As Integer, ByVal user As Integer) As Integer
	Public Declare Function BASS_Encode_ServerKick Lib "bassenc.dll" (ByVal handle As Integer, ByVal client As String) As Integer

End Module
End Namespace
