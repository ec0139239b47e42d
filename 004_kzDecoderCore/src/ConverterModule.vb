''' <summary>
''' Maps audio file paths to an AudioFormatType and those types to display names, and declares the
''' P/Invoke bindings to the native encoder, decoder, tagging, CD-ripping and playback libraries.
''' Most native groups follow one shape. An Init or Open call receives a handle variable by
''' reference, later calls pass that handle, and a Close or Free call ends the session. Decode calls
''' hand back a native buffer pointer and its size through ByRef arguments. The GOGO and AVI groups
''' take no handle, so whatever state they depend on is held inside their libraries rather than
''' passed in. The structures marshal by field order and width, so their layouts must stay in step
''' with the native definitions.
''' </summary>
Public Module ConverterModule
    ''' <summary>
    ''' Returns langID unchanged, so any lookup yields the ID itself. Its one-String-in,
    ''' one-String-out signature matches LangReaderReadDelegate, so it can be supplied wherever that
    ''' delegate is expected.
    ''' </summary>
    Public Function LangReaderdRead(ByVal langID As String) As String
        Return langID
    End Function
    ''' <summary>
    ''' Any function taking and returning a single String fits this delegate, so callers can swap
    ''' the ID-to-text lookup without changing call sites.
    ''' </summary>
    Public Delegate Function LangReaderReadDelegate(ByVal Id As String) As String


    ''' <summary>
    ''' As a Structure, assigning it copies all three fields. BitDepth and Channels are Short while
    ''' the native Init calls below take Integer, so these values widen on the way in.
    ''' </summary>
    Public Structure AudioFormat
        Dim SamplingRate As Integer
        Dim BitDepth As Short
        Dim Channels As Short
    End Structure

    ''' <summary>
    ''' FilepathToAudioformat never returns MpegAudioGOGO, so a value of it comes from direct
    ''' assignment and not from a file extension. Every other member is reachable from at least one
    ''' extension.
    ''' </summary>
    Public Enum AudioFormatType
        Wave
        MpegAudio 'それ以外のmp* 系統はおしなべて同じやろ。
        MpegAudioGOGO
        WindowsMedia 'WMV,WMAもぜんぶこれ
        OggVorbis
        TwinVQ
        MonkeysAudio
        Midi
        Avi
        CDAudio
        FLAC
        KzTLA
    End Enum

    ''' <summary>
    ''' Takes the text after the last dot, lowercases it and matches it against a fixed list. For
    ''' "Song.MP3" the slice is "MP3", lowered to "mp3", which gives MpegAudio. A dot in a folder
    ''' name with none in the file name, as in C:\a.b\track, yields "b\track", which matches
    ''' nothing.
    ''' </summary>
    Public Function FilepathToAudioformat(ByVal Path As String) As AudioFormatType
        ' With no dot, LastIndexOf gives -1, so the +1 makes the slice start at 0 and the whole
        ' path is compared. A trailing dot leaves an empty string, which matches no case.
        Select Case Path.Substring(Path.LastIndexOf(".") + 1).ToLower()
            Case "wav"
                Return AudioFormatType.Wave
            Case "mp3", "mp2", "mp1", "rmp"
                Return AudioFormatType.MpegAudio
            Case "ape"
                Return AudioFormatType.MonkeysAudio
            Case "mid", "midi"
                Return AudioFormatType.Midi
            Case "cda"
                Return AudioFormatType.CDAudio
            Case "ogg"
                Return AudioFormatType.OggVorbis
            Case "avi"
                Return AudioFormatType.Avi
            Case "vqf"
                Return AudioFormatType.TwinVQ
            Case "wma", "asf", "wmv", "wm"
                Return AudioFormatType.WindowsMedia
            Case "flac"
                Return AudioFormatType.FLAC
            Case "kzt"
                Return AudioFormatType.KzTLA
        End Select
        ' Every extension outside the cases above ends here with a bare Exception that carries no
        ' message, so callers learn only that the format is unknown.
        Throw New Exception()
    End Function

    ''' <summary>
    ''' Labels differ from extension words; WindowsMedia gives "WMA" even when the path was a .wmv.
    ''' MpegAudioGOGO has no case, so for it the Select falls through and the function returns
    ''' Nothing.
    ''' </summary>
    Public Function AudioformatToFormatName(ByVal FormatType As AudioFormatType) As String
        Select Case FormatType
            Case AudioFormatType.Avi
                Return "AVI"
            Case AudioFormatType.CDAudio
                Return "AudioCD"
            Case AudioFormatType.Midi
                Return "Midi"
            Case AudioFormatType.MonkeysAudio
                Return "Monkey'sAudio"
            Case AudioFormatType.MpegAudio
                Return "MpegAudio"
            Case AudioFormatType.OggVorbis
                Return "OggVorbis"
            Case AudioFormatType.TwinVQ
                Return "TwinVQ"
            Case AudioFormatType.Wave
                Return "Wave"
            Case AudioFormatType.WindowsMedia
                Return "WMA"
            Case AudioFormatType.FLAC
                Return "FLAC"
            Case AudioFormatType.KzTLA
                Return "KzT LosslessAudio"
        End Select
    End Function

    'enum意味は、Microsoft MSDN Library 2003年7月号
    Public Const COMPRESSION_LEVEL_FAST As Short = 1000
    ''' <summary>
    ''' Levels rise in steps of 1000 from FAST. They are Short while the CompLevel parameter of
    ''' kzAPE_InitComp is Integer, so they widen without loss when passed.
    ''' </summary>
    Public Const COMPRESSION_LEVEL_NORMAL As Short = 2000
    Public Const COMPRESSION_LEVEL_HIGH As Short = 3000
    Public Const COMPRESSION_LEVEL_EXTRA_HIGH As Short = 4000

#Region "APEコーデック関連"
    'APEコーデック関連//////////////////////////////////////////
    Public Structure WAVEHEADER
        ''' <summary>
        ''' Field order and widths must match the 44-byte header. Under the default ANSI marshaling
        ''' each ID is four single-byte characters, giving offsets RiffID 0, RiffSize
        ''' 4, WaveID 8, FmtID 12, FmtSize 16, wFormatTag 20, nChannels 22, nSamplesPerSec 24,
        ''' nAvgBytesPerSec 28, nBlockAlign 32, wBitsPerSample 34, DataID 36 and nDataBytes 40.
        ''' Reordering or widening a field shifts every later offset.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=4)> Public RiffID As Char()
        Public RiffSize As Integer
        ''' <summary>
        ''' Like RiffID, the WaveID, FmtID and DataID arrays occupy fixed four-element inline slots,
        ''' so each array handed to the marshaler should hold exactly four Chars.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=4)> Public WaveID As Char()
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=4)> Public FmtID As Char()
        Public FmtSize As Integer
        Public wFormatTag As Short
        Public nChannels As Short
        Public nSamplesPerSec As Integer
        Public nAvgBytesPerSec As Integer
        Public nBlockAlign As Short
        Public wBitsPerSample As Short
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=4)> Public DataID As Char()
        Public nDataBytes As Integer
    End Structure
    ''' <summary>
    ''' Handle is ByRef so the native call can store the new compressor handle in the caller's
    ''' variable; kzAPE_Compress and kzAPE_FreeComp take that same variable. LPStr narrows FilePath
    ''' to the ANSI code page, so characters outside it do not survive.
    ''' </summary>
    Public Declare Function kzAPE_InitComp Lib "kzAPE.dll" _
    (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal FilePath As String, ByVal SamplingRate As Integer, ByVal BitDepth As Integer, ByVal Channels As Integer, _
    ByVal MaxBufferSize As Integer, ByVal CompLevel As Integer) As Integer
    ''' <summary>
    ''' The Short array crosses as a pointer to its first element, so BufferSize is the only bound
    ''' the native side receives.
    ''' </summary>
    Public Declare Function kzAPE_Compress Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByVal Buffer() As Short, ByVal BufferSize As Integer) As Integer
    Public Declare Sub kzAPE_FreeComp Lib "kzAPE.dll" (ByRef Handle As IntPtr)

    ''' <summary>
    ''' Sampling rate, bit depth, channels and block size all come back through ByRef integers, so
    ''' the caller learns the stream format only after this call succeeds.
    ''' </summary>
    Public Declare Function kzAPE_InitDecomp Lib "kzAPE.dll" _
    (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal FilePath As String, ByRef SamplingRate As Integer, ByRef BitDepth As Integer, ByRef Channels As Integer, ByRef BlockSize As Integer) As Integer
    ''' <summary>
    ''' Pointer and BlockCount are both outputs. kzAPE_FreeDecomp takes the same Pointer variable
    ''' together with the handle, so keep it until the session ends.
    ''' </summary>
    Public Declare Function kzAPE_Decompress Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByRef Pointer As IntPtr, ByRef BlockCount As Integer) As Integer
    Public Declare Function kzAPE_GetTimeLength Lib "kzAPE.dll" (ByRef Handle As IntPtr) As Integer
    Public Declare Function kzAPE_SetTimePosition Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByVal NewMSec As Integer) As Integer
    Public Declare Sub kzAPE_FreeDecomp Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByRef Pointer As IntPtr)

    Public Declare Function kzAPE_TagReaderInit Lib "kzAPE.dll" (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal ApeFile As String) As Integer
    ''' <summary>
    ''' FieldName has no MarshalAs, so the Declare statement's default ANSI character set applies,
    ''' the same single-byte form as the LPStr-marked arguments. The value comes back as a raw
    ''' pointer with its length in FieldSize, and kzAPE_FreePointer is the declaration here that
    ''' takes such a pointer back.
    ''' </summary>
    Public Declare Function kzAPE_TagReaderReadTag Lib "kzAPE.dll" _
    (ByRef Handle As IntPtr, ByVal FieldName As String, ByRef FieldValue As IntPtr, ByRef FieldSize As Integer) As Integer
    Public Declare Sub kzAPE_TagReaderAddField Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByVal FieldName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal FieldValue As String)
    Public Declare Sub kzAPE_TagReaderSave Lib "kzAPE.dll" (ByRef Handle As IntPtr)
    Public Declare Sub kzAPE_TagReaderClearTag Lib "kzAPE.dll" (ByRef Handle As IntPtr)
    Public Declare Sub kzAPE_TagReaderClose Lib "kzAPE.dll" (ByRef Handle As IntPtr)

    Public Declare Sub kzAPE_FreePointer Lib "kzAPE.dll" (ByRef Pointer As IntPtr)

#End Region

#Region "GOGOコーデック関連"
    '/////////////////////////////////////////////////GOGOコーデック関連
    Public Const ME_NOERR As Short = 0
    ''' <summary>
    ''' ME_NOERR is the only zero value among these result codes, and the numbering jumps from 2 to
    ''' 10. Compare MPGE_ results against the named constants rather than by sign or range.
    ''' </summary>
    Public Const ME_EMPTYSTREAM As Short = 1
    Public Const ME_HALTED As Short = 2
    Public Const ME_INTERNALERROR As Short = 10
    Public Const ME_PARAMERROR As Short = 11
    Public Const ME_NOFPU As Short = 12
    Public Const ME_INFILE_NOFOUND As Short = 13
    Public Const ME_OUTFILE_NOFOUND As Short = 14
    Public Const ME_FREQERROR As Short = 15
    Public Const ME_BITRATEERROR As Short = 16
    Public Const ME_WAVETYPE_ERR As Short = 17
    Public Const ME_CANNOT_SEEK As Short = 18
    Public Const ME_BITRATE_ERR As Short = 19
    Public Const ME_BADMODEORLAYER As Short = 20
    Public Const ME_NOMEMORY As Short = 21
    Public Const ME_CANNOT_SET_SCOPE As Short = 22

    Public Const ME_CANNOT_CREATE_THREAD As Short = 23
    Public Const ME_WRITEERROR As Short = 24 'コンバート中にハードディスクの空き容量がなくなった場合に発生する

    ''' <summary>
    ''' MC_ selectors are interleaved with the option values listed after them, and those values
    ''' overlap across groups; MC_INPUTFILE and MC_INPDEV_STDIO are both 1. An option constant has
    ''' meaning only alongside the selector just above it.
    ''' </summary>
    Public Const MC_INPUTFILE As Short = 1
    Public Const MC_INPDEV_FILE As Short = 0 'fixed 入力モード
    Public Const MC_INPDEV_STDIO As Short = 1
    Public Const MC_INPDEV_USERFUNC As Short = 2
    Public Const MC_OUTPUTFILE As Short = 2
    Public Const MC_OUTDEV_FILE As Short = 0
    Public Const MC_OUTDEV_STDOUT As Short = 1
    Public Const MC_OUTDEV_USERFUNC As Short = 2
    Public Const MC_OUTDEV_USERFUNC_WITHVBRTAG As Short = 3
    Public Const MC_ENCODEMODE As Short = 3
    Public Const MC_MODE_MONO As Short = 0
    Public Const MC_MODE_STEREO As Short = 1
    Public Const MC_MODE_JOINT As Short = 2
    Public Const MC_MODE_MSSTEREO As Short = 3
    Public Const MC_MODE_DUALCHANNEL As Short = 4
    ''' <summary>
    ''' MG_BITRATE (4) and MG_COUNT_FRAME (15) use values that no MC_ selector in this list also
    ''' uses.
    ''' </summary>
    Public Const MG_BITRATE As Short = 4
    Public Const MC_OUTFREQ As Short = 6
    Public Const MG_COUNT_FRAME As Short = 15
    Public Const MC_VBR As Short = 18
    Public Const MC_VBRBITRATE As Short = 30
    Public Const MC_ENCODE_QUALITY As Short = 36
    Public Const MC_ABR As Short = 37 ' encodemode
    Public Const MC_USEPSY As Short = 8
    Public Const MC_USELPF16 As Short = 9
    Public Const MC_EMPHASIS As Short = 17

    ''' <summary>
    ''' Every MPGE_ declaration binds through Alias to a VB-specific export and carries no handle,
    ''' so whatever configuration and progress these calls depend on lives inside gogo.dll.
    ''' </summary>
    Public Declare Function MPGE_initializeWork Lib "gogo.dll" Alias "MPGE_initializeWorkVB" () As Integer
    ''' <summary>
    ''' Three declarations share the MPGE_setConfigureVB entry point and differ only in the third
    ''' argument: a String, an Integer, or a ByRef MCP_INPDEV_USERFUNC. The compiler picks the
    ''' overload from the argument's type.
    ''' </summary>
    Public Declare Function MPGE_setConfigureStrings Lib "gogo.dll" Alias "MPGE_setConfigureVB" (ByVal mode As Integer, ByVal dwPara1 As Integer, ByVal dwPara2 As String) As Integer
    Public Declare Function MPGE_setConfigureLong Lib "gogo.dll" Alias "MPGE_setConfigureVB" (ByVal mode As Integer, ByVal dwPara1 As Integer, ByVal dwPara2 As Integer) As Integer
    ''' <summary>
    ''' The structure goes by reference, and its delegate field becomes a native function pointer.
    ''' The delegate object must stay referenced from managed code for as long as gogo.dll may call
    ''' it, because the marshaler does not keep it alive.
    ''' </summary>
    Public Declare Function MPGE_setConfigureLong Lib "gogo.dll" Alias "MPGE_setConfigureVB" (ByVal mode As Integer, ByVal dwPara1 As Integer, ByRef dwPara2 As MCP_INPDEV_USERFUNC) As Integer
    ''' <summary>
    ''' The queried setting is written into dwParam; the return value is a status code.
    ''' </summary>
    Public Declare Function MPGE_getConfigure Lib "gogo.dll" Alias "MPGE_getConfigureVB" (ByVal mode As Integer, ByRef dwParam As Integer) As Integer
    Public Declare Function MPGE_detectConfigure Lib "gogo.dll" Alias "MPGE_detectConfigureVB" () As Integer
    Public Declare Function MPGE_processFrame Lib "gogo.dll" Alias "MPGE_processFrameVB" () As Integer
    Public Declare Function MPGE_closeCoder Lib "gogo.dll" Alias "MPGE_closeCoderVB" () As Integer
    Public Declare Function MPGE_endCoder Lib "gogo.dll" Alias "MPGE_endCoderVB" () As Integer
    Public Declare Function MPGE_getVersion Lib "gogo.dll" Alias "MPGE_getVersionVB" (ByRef vercode As Integer, ByVal verstring As String) As Integer
    Public Declare Function MPGE_getUnitStates Lib "gogo.dll" Alias "MPGE_getUnitStatesVB" (ByRef nUnitCode As Integer) As Integer
    ''' <summary>
    ''' The callback gets an unmanaged pointer and a length, not a managed array, so it has to read
    ''' or write through Buf with Marshal methods.
    ''' </summary>
    Public Delegate Function dlgMCP_USERFUNC(ByVal Buf As IntPtr, ByVal BufLength As Integer) As Integer
    Public Structure MCP_INPDEV_USERFUNC
        Dim pUserFunc As dlgMCP_USERFUNC
        Dim nSize As Integer
        Dim nBit As Integer
        Dim nFreq As Integer
        Dim nChn As Integer
    End Structure
#End Region

#Region "OggVorbiseコーデック関連"
    'OggVorbis関連//////////////////////////////////////////
    Public Structure encode_info
        ''' <summary>
        ''' ByValTStr embeds the path inline as a 512-character buffer, one byte per character under
        ''' the structure's default ANSI set. The marshaler truncates longer paths and keeps room
        ''' for the terminator, so at most 511 characters arrive.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=512)> Public OutputFile As String
        ''' <summary>
        ''' ManagementMode is one byte, and the default sequential layout pads three bytes after it.
        ''' MinBitrate therefore starts on a four-byte boundary at offset 516 (512 + 1 + 3).
        ''' </summary>
        Public ManagementMode As Byte
        Public MinBitrate As Integer
        Public NomBitrate As Integer
        Public MaxBitrate As Integer
        Public Quality As Single
    End Structure
    Public Structure in_wave_info
        Dim SamplesPerSec As Integer
        Dim BitPerSample As Integer
        Dim Channels As Integer
    End Structure
    ''' <summary>
    ''' ei and iwi go by reference, so the native side reads both structures in place. The handle it
    ''' writes back is the one the Encode and Close calls take.
    ''' </summary>
    Public Declare Function kzOgg_Vorbis_EncoderInit Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr, ByRef ei As encode_info, ByRef iwi As in_wave_info) As Integer
    Public Declare Function kzOgg_Vorbis_EncoderEncode Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr, ByVal Buffer() As Short, ByVal BufferSize As Integer, ByVal SampleCount As Integer) As Integer
    Public Declare Function kzOgg_Vorbis_EncoderClose Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr) As Integer

    ''' <summary>
    ''' Only sampling rate and channels are returned. There is no bit-depth output, unlike
    ''' kzAPE_InitDecomp and kzFLAC_DecoderInit.
    ''' </summary>
    Public Declare Function kzOgg_Vorbis_DecoderInit Lib "kzOggVorbis.dll" _
    (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal OggPath As String, ByRef SamplingRate As Integer, ByRef Channels As Integer) As Integer
    ''' <summary>
    ''' Output is reported as a native pointer plus ByteSize. kzOgg_Vorbis_DecoderClose takes that
    ''' Pointer variable back along with the handle.
    ''' </summary>
    Public Declare Function kzOgg_Vorbis_DecoderDecode Lib "kzOggVorbis.dll" _
    (ByRef Handle As IntPtr, ByRef Pointer As IntPtr, ByRef ByteSize As Integer) As Integer
    Public Declare Function kzOgg_Vorbis_DecoderSetTimePosition Lib "kzOggVorbis.dll" _
    (ByRef Handle As IntPtr, ByVal NewMsec As Integer) As Integer
    Public Declare Function kzOgg_Vorbis_DecoderGetTimeLength Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr) As Integer
    Public Declare Function kzOgg_Vorbis_DecoderClose Lib "kzOggVorbis.dll" _
    (ByRef Handle As IntPtr, ByRef Pointer As IntPtr) As Integer

    Public Declare Function kzOgg_Vorbis_CommentInit Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal VorbisFile As String) As Integer
    Public Declare Function kzOgg_Vorbis_CommentRead Lib "kzOggVorbis.dll" _
    (ByRef Handle As IntPtr, ByVal FieldName As String, ByVal FieldNameSize As Integer, ByRef FieldValue As IntPtr, ByRef FieldSize As Integer) As Integer
    ''' <summary>
    ''' Fields are passed as raw bytes, so the caller chooses the text encoding here, unlike the
    ''' LPStr file paths elsewhere in this region.
    ''' </summary>
    Public Declare Sub kzOgg_Vorbis_CommentAdd Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr, ByVal Field() As Byte)
    Public Declare Sub kzOgg_Vorbis_CommentClear Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr)
    Public Declare Sub kzOgg_Vorbis_CommentSave Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal TempPath As String)
    Public Declare Sub kzOgg_Vorbis_CommentClose Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr)
#End Region

#Region "AudioCDコーデック"
    ''' <summary>
    ''' mciGetErrorStringA writes the text for an MCI error code into lpstrBuffer, up to uLength
    ''' characters. The error code is typically a nonzero result from mciSendString.
    ''' </summary>
    Public Declare Function mciGetErrorString Lib "winmm.dll" Alias "mciGetErrorStringA" (ByVal dwError As Integer, ByVal lpstrBuffer As String, ByVal uLength As Integer) As Integer
    ''' <summary>
    ''' A zero result means success. Any reply is written into lpstrReturnString, up to
    ''' uReturnLength characters, so the string passed must already be that long.
    ''' </summary>
    Public Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As Integer, ByVal hwndCallback As Integer) As Integer
#End Region

#Region "TwinVQコーデック関連"
    ''' <summary>
    ''' Channels comes before SamplingRate here, the reverse of kzAPE_InitComp and
    ''' kzFLAC_EncoderInit. Swapping the two still compiles but passes wrong values.
    ''' </summary>
    Public Declare Function tvqEncoderInit Lib "kzTvq.dll" (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal OutTvqPath As String, ByVal Channels As Integer, ByVal SamplingRate As Integer, ByVal Bitrate As Integer, ByVal N_CAN As Integer) As Integer
    ''' <summary>
    ''' No length goes with Buffer; only the array's address reaches the native encoder.
    ''' </summary>
    Public Declare Function tvqEncoderEncode Lib "kzTvq.dll" (ByRef Handle As IntPtr, ByVal Buffer() As Short) As Integer
    Public Declare Function tvqEncoderClose Lib "kzTvq.dll" (ByRef Handle As IntPtr) As Integer

    ''' <summary>
    ''' BufSize is an output of init, and tvqDecoderDecode reports no size of its own.
    ''' </summary>
    Public Declare Function tvqDecoderInit Lib "kzTvq.dll" (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal TvqPath As String, ByRef SamplingRate As Integer, ByRef Channels As Integer, ByRef BufSize As Integer) As Integer
    Public Declare Function tvqDecoderDecode Lib "kzTvq.dll" (ByRef Handle As IntPtr, ByRef pBuffer As IntPtr) As Integer
    Public Declare Function tvqDecoderSetTimePosition Lib "kzTvq.dll" (ByRef Handle As IntPtr, ByVal NewPos As Integer) As Integer
    Public Declare Function tvqDecoderGetTimeLength Lib "kzTvq.dll" (ByRef Handle As IntPtr) As Integer
    ''' <summary>
    ''' Unlike the APE, Ogg and WMA decoders, close takes only the handle and no buffer pointer.
    ''' </summary>
    Public Declare Function tvqDecoderClose Lib "kzTvq.dll" (ByRef Handle As IntPtr) As Integer
#End Region

#Region "WMA"
    ''' <summary>
    ''' OutFile is a Byte array, so the caller encodes the output path itself. encMode, encPara1 and
    ''' encPara2 are passed through as plain integers.
    ''' </summary>
    Public Declare Function WMAEncoderInit Lib "kzWMA.dll" Alias "WMAEncoderInit" (ByRef ClassHandle As IntPtr, ByVal Sampling As Integer, ByVal Channels As Integer, ByVal encMode As Integer, ByVal encPara1 As Integer, ByVal encPara2 As Integer, ByVal OutFile() As Byte) As Integer
    ''' <summary>
    ''' WMAEncoderPreprocess and WMAEncoderWriteSample share one signature, a Short sample array
    ''' with a separate Size. Each has Begin and End counterparts declared below that take only the
    ''' handle.
    ''' </summary>
    Public Declare Function WMAEncoderPreprocess Lib "kzWMA.dll" Alias "WMAEncoderPreprocess" (ByRef ClassHandle As IntPtr, ByVal Sample() As Short, ByVal Size As Integer) As Integer
    Public Declare Function WMAEncoderWriteSample Lib "kzWMA.dll" Alias "WMAEncoderWriteSample" (ByRef ClassHandle As IntPtr, ByVal Sample() As Short, ByVal Size As Integer) As Integer
    Public Declare Function WMAEncoderClose Lib "kzWMA.dll" Alias "WMAEncoderClose" (ByRef ClassHandle As IntPtr) As Integer
    Public Declare Function WMAEncoderBeginWrite Lib "kzWMA.dll" Alias "WMAEncoderBeginWrite" (ByRef ClassHandle As IntPtr) As Integer
    Public Declare Function WMAEncoderEndWrite Lib "kzWMA.dll" Alias "WMAEncoderEndWrite" (ByRef ClassHandle As IntPtr) As Integer
    Public Declare Function WMAEncoderBeginPreprocess Lib "kzWMA.dll" Alias "WMAEncoderBeginPreprocess" (ByRef ClassHandle As IntPtr) As Integer
    Public Declare Function WMAEncoderEndPreprocess Lib "kzWMA.dll" Alias "WMAEncoderEndPreprocess" (ByRef ClassHandle As IntPtr) As Integer

    ''' <summary>
    ''' StreamNumber is returned here and passed ByVal to WMADecoderDecode, so the value from init
    ''' is the one each decode call takes.
    ''' </summary>
    Public Declare Function WMADecoderInit Lib "kzWMA.dll" Alias "WMADecoderInit" (ByRef ClassHandle As IntPtr, ByVal WMAFile As Byte(), ByRef SamplingRate As Integer, ByRef Channels As Integer, ByRef StreamNumber As Integer) As Integer
    Public Declare Function WMADecoderDecode Lib "kzWMA.dll" Alias "WMADecoderDecode" (ByRef ClassHandle As IntPtr, ByVal StreamNumber As Integer, ByRef pBuffer As IntPtr) As Integer
    Public Declare Function WMADecoderGetTimeLength Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr) As Integer
    Public Declare Function WMADecoderSetTimePosition Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr, ByVal NewMSec As Integer) As Integer
    ''' <summary>
    ''' Close takes pBuffer as well as the handle, the same variable that the decode calls fill.
    ''' </summary>
    Public Declare Function WMADecoderClose Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr, ByRef pBuffer As IntPtr) As Integer

#End Region

#Region "AVIリッピングモジュールaviReader"
    'リッピング用関数
    Public Declare Function AviReader_WritePCM Lib "kzAvi.dll" (ByVal InFile As String, ByVal OutFile As String) As Integer
    ''' <summary>
    ''' These take no handle, so end point, current position and stop all act on whatever rip the
    ''' library is running at the time.
    ''' </summary>
    Public Declare Function AviReader_GetEndPoint Lib "kzAvi.dll" () As Integer
    Public Declare Function AviReader_GetCurrentPos Lib "kzAvi.dll" () As Integer
    Public Declare Sub AviReader_Stop Lib "kzAvi.dll" ()

    ''' <summary>
    ''' The a2w_ declarations are second names for the same four exports through Alias.
    ''' a2w_RippingStop and AviReader_Stop, for example, reach one native function and share its
    ''' state.
    ''' </summary>
    Public Declare Function a2w_RipPcmWave Lib "kzAvi.dll" Alias "AviReader_WritePCM" (ByVal InFile As String, ByVal OutFile As String) As Integer
    Public Declare Function a2w_GetMaximPos Lib "kzAvi.dll" Alias "AviReader_GetEndPoint" () As Integer
    Public Declare Function a2w_GetCurrentPos Lib "kzAvi.dll" Alias "AviReader_GetCurrentPos" () As Integer
    Public Declare Sub a2w_RippingStop Lib "kzAvi.dll" Alias "AviReader_Stop" ()
#End Region

#Region "Lame"
    ''' <summary>
    ''' Mode numbers for the nMode field of lame_config.
    ''' </summary>
    Public Const BE_MP3_MODE_STEREO As Integer = 0
    Public Const BE_MP3_MODE_JSTEREO As Integer = 1
    Public Const BE_MP3_MODE_DUALCHANNEL As Integer = 2
    Public Const BE_MP3_MODE_MONO As Integer = 3

    ''' <summary>
    ''' The underlying type is Integer, so nVbrMethod marshals as four bytes. VBR_METHOD_NONE is -1,
    ''' not 0, so "no method" is tested against NONE and not against zero.
    ''' </summary>
    Public Enum VBRMETHOD
        VBR_METHOD_NONE = -1
        VBR_METHOD_DEFAULT = 0
        VBR_METHOD_OLD = 1
        VBR_METHOD_NEW = 2
        VBR_METHOD_MTRH = 3
        VBR_METHOD_ABR = 4
    End Enum
    ''' <summary>
    ''' In a Structure, Dim fields are Public just like those marked Public. Each Boolean marshals
    ''' as a four-byte Win32 BOOL by default. That gives offsets 0 to 28 for the eight Integers, 32
    ''' to 52 for the six Booleans, then nVBRQuality 56, dwVbrAbr_bps 60, nVbrMethod 64, bNoRes 68,
    ''' bStrictIso 72 and nQuality 76, for 78 bytes padded to 80.
    ''' </summary>
    Public Structure lame_config
        Dim dwSampleRate As Integer
        Dim dwReSampleRate As Integer
        Dim nMode As Integer
        Public dwBitrate As Integer
        Dim dwMaxBitrate As Integer
        Dim dwMpegVersion As Integer
        Dim dwPsyModel As Integer
        Dim dwEmphasis As Integer

        Dim bPrivate As Boolean
        Dim bCRC As Boolean
        Dim bCopyright As Boolean
        Dim bOriginal As Boolean
        Dim bWriteVBRHeader As Boolean
        Dim bEnableVBR As Boolean
        Public nVBRQuality As Integer
        '当初のレイアウトではこのフィールドはshortだが、なんだか非常に困るのである。
        Public dwVbrAbr_bps As Integer
        Public nVbrMethod As VBRMETHOD
        Dim bNoRes As Boolean
        Dim bStrictIso As Boolean
        Dim nQuality As Short
    End Structure
    ''' <summary>
    ''' LameConfig goes by reference. OutFile has no MarshalAs, so the Declare default sends it as
    ''' ANSI.
    ''' </summary>
    Public Declare Function LameEncoderInit Lib "kzLAME.dll" (ByRef Handle As IntPtr, ByVal OutFile As String, ByRef LameConfig As lame_config) As Integer
    Public Declare Function LameEncoderClose Lib "kzLAME.dll" (ByRef Handle As IntPtr) As Integer
    ''' <summary>
    ''' The array crosses as a pointer, so ByteSize is the only bound the native encoder gets for
    ''' it.
    ''' </summary>
    Public Declare Function LameEncoderEncode Lib "kzLAME.dll" (ByRef Handle As IntPtr, ByVal Buffer() As Short, ByVal ByteSize As Integer) As Integer
#End Region

#Region "MAD"
    ''' <summary>
    ''' Unlike the other decoder inits, this one also returns TimeLength alongside BlockSize.
    ''' </summary>
    Public Declare Function kzMAD_init Lib "kzMAD.dll" (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal MpgFile As String, ByRef SamplingRate As Integer, ByRef Channels As Integer, ByRef TimeLength As Integer, ByRef BlockSize As Integer) As Integer
    ''' <summary>
    ''' ByteSize is ByVal here, an input chosen by the caller. The APE, Ogg and FLAC decode calls
    ''' instead return their sizes through ByRef outputs.
    ''' </summary>
    Public Declare Function kzMAD_decode Lib "kzMAD.dll" (ByRef Handle As IntPtr, ByRef Pointer As IntPtr, ByVal ByteSize As Integer) As Integer
    Public Declare Function kzMAD_GetTimeLength Lib "kzMAD.dll" (ByRef Handle As IntPtr) As Integer
    Public Declare Function kzMAD_SetPosition Lib "kzMAD.dll" (ByRef Handle As IntPtr, ByVal NewMSec As Integer) As Integer
    ''' <summary>
    ''' Close takes back the Pointer variable filled by kzMAD_decode along with the handle.
    ''' </summary>
    Public Declare Function kzMAD_close Lib "kzMAD.dll" (ByRef Handle As IntPtr, ByRef Pointer As IntPtr) As Integer
#End Region


#Region "AccurateRip"
    ''' <summary>
    ''' The drive list comes back as a native pointer with its element count or size in ListSize.
    ''' </summary>
    Public Declare Function kzAkRip_GetCDList Lib "kzAkRip.dll" (ByRef List As IntPtr, ByRef ListSize As Integer) As Integer
    Public Declare Function kzAkRip_OpenCD Lib "kzAkRip.dll" _
    (ByRef handle As IntPtr, ByVal DriveIndex As Integer, ByVal MaxNumFrames As Integer, ByVal JitterON As Integer) As Integer
    Public Declare Function kzAkRip_GetTrackAdrs Lib "kzAkRip.dll" (ByRef handle As IntPtr, ByVal TrackNum As Integer) As Integer
    Public Declare Function kzAkRip_GetTrackNum Lib "kzAkRip.dll" (ByRef handle As IntPtr) As Integer
    ''' <summary>
    ''' Only this call in the region takes handle ByVal, passing the handle's value instead of the
    ''' address of the caller's variable. The frames come back through Buffer, with their size in
    ''' byteSize.
    ''' </summary>
    Public Declare Function kzAkRip_ReadFrames Lib "kzAkRip.dll" _
    (ByVal handle As IntPtr, ByVal StartFrame As Integer, ByVal FrameNum As Integer, ByRef byteSize As Integer, ByRef Buffer As IntPtr) As Integer
    ''' <summary>
    ''' The disc ID comes back as four separate ByRef bytes, Id1 to Id4.
    ''' </summary>
    Public Declare Function kzAkRip_GetDiskID Lib "kzAkRip.dll" _
    (ByRef handle As IntPtr, ByRef Id1 As Byte, ByRef Id2 As Byte, ByRef Id3 As Byte, ByRef Id4 As Byte) As Integer
    Public Declare Function kzAkRip_ResetOverlap Lib "kzAkRip.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzAkRip_CloseCD Lib "kzAkRip.dll" (ByRef handle As IntPtr) As Integer
#End Region

#Region "kzDxPlayer"
    ''' <summary>
    ''' The path is a Byte array, so the caller produces its encoded bytes. Every other kzDxPlayer
    ''' call takes the handle written here.
    ''' </summary>
    Public Declare Function kzDxPlayer_FileOpen Lib "kzDirectX.dll" (ByRef handle As IntPtr, ByVal bytWFilePath As Byte()) As Integer
    Public Declare Function kzDxPlayer_Play Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzDxPlayer_Stop Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzDxPlayer_Pause Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzDxPlayer_SetPosition Lib "kzDirectX.dll" (ByRef handle As IntPtr, ByVal NewPos As Integer) As Integer
    Public Declare Function kzDxPlayer_GetPosition Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzDxPlayer_GetPlayStatus Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzDxPlayer_GetLength Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzDxPlayer_GetVolume Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzDxPlayer_SetVolume Lib "kzDirectX.dll" (ByRef handle As IntPtr, ByVal VolPercent As Integer) As Integer
    Public Declare Function kzDxPlayer_FileClose Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
#End Region

#Region "kzFLAC"
    'kzFLAC
    Public Structure FLAC_ENCODER_PARAMETER
        ''' <summary>
        ''' These five fields match, in order and type, the last five parameters of
        ''' kzFLAC_EncoderInit. That call takes them as separate arguments, so a filled instance is
        ''' unpacked field by field.
        ''' </summary>
        Dim LPC As Integer
        Dim BlockSize As Integer
        Dim MidSide As Byte
        Dim ModelSearch As Byte
        Dim RiceOrder As Integer
    End Structure
    Public Declare Function kzFLAC_EncoderInit Lib "kzFLAC.dll" (ByRef handle As IntPtr, ByVal outpath As String, ByVal SamplingRate As Integer, ByVal BitsPerSample As Integer, ByVal Channels As Integer, _
    ByVal LPC As Integer, ByVal BlockSize As Integer, ByVal MidSide As Byte, ByVal ModelSearch As Byte, ByVal RiceOrder As Integer) As Integer
    Public Declare Function kzFLAC_EncoderProcess Lib "kzFLAC.dll" (ByRef handle As IntPtr, ByVal Buffer() As Short, ByVal NumSamples As Integer) As Integer
    Public Declare Function kzFLAC_EncoderClose Lib "kzFLAC.dll" (ByRef handle As IntPtr) As Integer

    ''' <summary>
    ''' Rate, bits and channels are returned here. kzFLAC_DecoderDecodeSamples then reports how many
    ''' samples each call produced through ReadedSamples.
    ''' </summary>
    Public Declare Function kzFLAC_DecoderInit Lib "kzFLAC.dll" (ByRef handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal StrInPath As String, ByRef SamplingRate As Integer, ByRef BitsPerSample As Integer, ByRef Channels As Integer) As Integer
    Public Declare Function kzFLAC_DecoderDecodeSamples Lib "kzFLAC.dll" (ByRef handle As IntPtr, ByRef Buffer As IntPtr, ByRef ReadedSamples As Integer) As Integer
    Public Declare Function kzFLAC_DecoderGetTimeLength Lib "kzFLAC.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzFLAC_DecoderClose Lib "kzFLAC.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzFLAC_DecoderSetPosition Lib "kzFLAC.dll" (ByRef handle As IntPtr, ByVal NewPos As Integer) As Integer

    Public Declare Function kzFLAC_TagMgrOpen Lib "kzFLAC.dll" (ByRef handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal FilePath As String) As Integer
    ''' <summary>
    ''' Buffer is allocated by the caller and passed without a length; only its address reaches the
    ''' native side.
    ''' </summary>
    Public Declare Function kzFLAC_TagMgrRead Lib "kzFLAC.dll" (ByRef handle As IntPtr, ByVal FieldName As String, ByVal Buffer() As Byte) As Integer
    Public Declare Function kzFLAC_TagMgrDeleteAll Lib "kzFLAC.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzFLAC_TagMgrCreate Lib "kzFLAC.dll" (ByRef handle As IntPtr) As Integer
    ''' <summary>
    ''' The field is passed as raw bytes, so the caller picks its encoding, as with
    ''' kzOgg_Vorbis_CommentAdd.
    ''' </summary>
    Public Declare Function kzFLAC_TagMgrAddField Lib "kzFLAC.dll" (ByRef handle As IntPtr, ByVal Field() As Byte) As Integer
    Public Declare Function kzFLAC_TagMgrSave Lib "kzFLAC.dll" (ByRef handle As IntPtr) As Integer
    Public Declare Function kzFLAC_TagMgrClose Lib "kzFLAC.dll" (ByRef handle As IntPtr) As Integer
#End Region

#Region "KzTLA"
    ''' <summary>
    ''' Init takes the handle ByRef to receive it, but every later KzTLA call takes it ByVal and
    ''' passes the stored value.
    ''' </summary>
    Public Declare Function KzTLA_Init Lib "KzTLADLL.dll" (ByRef handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal inpath As String) As Integer
    ''' <summary>
    ''' length is a VB Long, which is 64 bits, while bits and channels are Short, 16 bits. The
    ''' native parameters must have those widths, or the out values land in the wrong places.
    ''' </summary>
    Public Declare Sub KzTLA_getInfo Lib "KzTLADLL.dll" (ByVal handle As IntPtr, ByRef sampling As Integer, ByRef bits As Short, ByRef channels As Short, ByRef length As Long)
    ''' <summary>
    ''' Each call returns a buffer pointer and readedSize through ByRef arguments.
    ''' </summary>
    Public Declare Function KzTLA_Process Lib "KzTLADLL.dll" (ByVal handle As IntPtr, ByRef buffer As IntPtr, ByRef readedSize As Integer) As Integer
    ''' <summary>
    ''' newPos is a 64-bit Long, the same width as the length that KzTLA_getInfo returns.
    ''' </summary>
    Public Declare Function KzTLA_Seek Lib "KzTLADLL.dll" (ByVal handle As IntPtr, ByVal newPos As Long) As Integer
    Public Declare Sub KzTLA_Close Lib "KzTLADLL.dll" (ByVal handle As IntPtr)
#End Region


End Module
