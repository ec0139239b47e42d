' Declares the native entry points the program calls to encode, decode, tag, rip CDs, pull audio
' from AVI files and play audio. It also declares the structures, constants and enums those calls
' exchange, plus three helpers that map between file extensions, format names and AudioFormatType.
' Most libraries take a handle variable by reference, starting with an init or open call, and the
' same variable must be passed to every later call up to close or free. Several decoders hand back
' a native pointer that their close or free call also takes. The gogo and kzAvi entries take no
' handle, so their state stays inside the library between calls. The structures are laid out for
' marshaling, so their field order and types must keep matching what the libraries read.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Public Module ConverterModule

#Region "kzAPE API"
    ''' <summary>
    ''' Opens a compressor on FilePath with the given PCM format and level, with the path marshaled
    ''' as an ANSI string. Handle goes by reference here and in kzAPE_Compress and kzAPE_FreeComp,
    ''' so the same variable must be reused across the three calls.
    ''' </summary>
    Declare Function kzAPE_InitComp Lib "kzAPE.dll" (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal FilePath As String, ByVal SamplingRate As Integer, ByVal BitDepth As Integer, ByVal Channels As Integer, ByVal MaxBufferSize As Integer, ByVal CompLevel As Integer) As Integer
    ''' <summary>
    ''' The Short array is passed as a pointer to its first element, so the library reads 16-bit
    ''' values straight from it. BufferSize must not describe more data than the array holds.
    ''' </summary>
    Declare Function kzAPE_Compress Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByVal Buffer() As Short, ByVal BufferSize As Integer) As Integer
    Declare Sub kzAPE_FreeComp Lib "kzAPE.dll" (ByRef Handle As IntPtr)
    ''' <summary>
    ''' The format comes back through the ByRef outputs, so callers learn rate, depth, channels and
    ''' block size from this call rather than supplying them.
    ''' </summary>
    Declare Function kzAPE_InitDecomp Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByVal FilePath As String, ByRef SamplingRate As Integer, ByRef BitDepth As Integer, ByRef Channels As Integer, ByRef BlockSize As Integer) As Integer
    ''' <summary>
    ''' Pointer receives native memory with the decoded data and BlockCount its amount. The same
    ''' Pointer variable is later handed to kzAPE_FreeDecomp together with the handle.
    ''' </summary>
    Declare Function kzAPE_Decompress Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByRef Pointer As IntPtr, ByRef BlockCount As Integer) As Integer
    Declare Function kzAPE_GetTimeLength Lib "kzAPE.dll" (ByRef Handle As IntPtr) As Integer
    Declare Function kzAPE_SetTimePosition Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByVal NewMSec As Integer) As Integer
    Declare Sub kzAPE_FreeDecomp Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByRef Pointer As IntPtr)
    Declare Function kzAPE_TagReaderInit Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByVal ApeFile As String) As Integer
    ''' <summary>
    ''' FieldValue comes back as a native pointer and FieldSize as its length, so the caller must
    ''' copy the bytes out, for example with Marshal.Copy. kzAPE_FreePointer takes a pointer of this
    ''' kind by reference.
    ''' </summary>
    Declare Function kzAPE_TagReaderReadTag Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByVal FieldName As String, ByRef FieldValue As IntPtr, ByRef FieldSize As Integer) As Integer
    Declare Sub kzAPE_TagReaderAddField Lib "kzAPE.dll" (ByRef Handle As IntPtr, ByVal FieldName As String, ByVal FieldValue As String)
    Declare Sub kzAPE_TagReaderSave Lib "kzAPE.dll" (ByRef Handle As IntPtr)
    Declare Sub kzAPE_TagReaderClearTag Lib "kzAPE.dll" (ByRef Handle As IntPtr)
    Declare Sub kzAPE_TagReaderClose Lib "kzAPE.dll" (ByRef Handle As IntPtr)
    Declare Sub kzAPE_FreePointer Lib "kzAPE.dll" (ByRef Pointer As IntPtr)
#End Region

#Region "gogo.dll API"
    ''' <summary>
    ''' Four levels spaced 1000 apart, declared as Short; VB widens them without loss when they are
    ''' passed to an Integer parameter.
    ''' </summary>
    Public Const COMPRESSION_LEVEL_FAST As Short = 1000
    Public Const COMPRESSION_LEVEL_NORMAL As Short = 2000
    Public Const COMPRESSION_LEVEL_HIGH As Short = 3000
    Public Const COMPRESSION_LEVEL_EXTRA_HIGH As Short = 4000

    ''' <summary>
    ''' Every gogo entry is bound through an Alias ending in VB, and none takes a handle. Settings
    ''' made through MPGE_setConfigureStrings or MPGE_setConfigureLong are therefore held inside the
    ''' library and shared by every later MPGE_ call in the process.
    ''' </summary>
    Declare Function MPGE_initializeWork Lib "gogo.dll" Alias "MPGE_initializeWorkVB" () As Integer
    ''' <summary>
    ''' This and both MPGE_setConfigureLong overloads bind one export and differ only in dwPara2. VB
    ''' picks the overload from the argument's type, and the marshaler then sends an ANSI string
    ''' pointer, a plain integer, or a pointer to an MCP_INPDEV_USERFUNC.
    ''' </summary>
    Declare Function MPGE_setConfigureStrings Lib "gogo.dll" Alias "MPGE_setConfigureVB" (ByVal mode As Integer, ByVal dwPara1 As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal dwPara2 As String) As Integer
    Declare Function MPGE_setConfigureLong Lib "gogo.dll" Alias "MPGE_setConfigureVB" (ByVal mode As Integer, ByVal dwPara1 As Integer, ByVal dwPara2 As Integer) As Integer
    ''' <summary>
    ''' The structure goes by reference, so its delegate field is marshaled as a function pointer.
    ''' The delegate object must stay referenced from managed code as long as the library may call
    ''' it, or the garbage collector can reclaim it.
    ''' </summary>
    Declare Function MPGE_setConfigureLong Lib "gogo.dll" Alias "MPGE_setConfigureVB" (ByVal mode As Integer, ByVal dwPara1 As Integer, ByRef dwPara2 As MCP_INPDEV_USERFUNC) As Integer
    Declare Function MPGE_getConfigure Lib "gogo.dll" Alias "MPGE_getConfigureVB" (ByVal mode As Integer, ByRef dwParam As Integer) As Integer
    Declare Function MPGE_detectConfigure Lib "gogo.dll" Alias "MPGE_detectConfigureVB" () As Integer
    Declare Function MPGE_processFrame Lib "gogo.dll" Alias "MPGE_processFrameVB" () As Integer
    Declare Function MPGE_closeCoder Lib "gogo.dll" Alias "MPGE_closeCoderVB" () As Integer
    Declare Function MPGE_endCoder Lib "gogo.dll" Alias "MPGE_endCoderVB" () As Integer

    Declare Function MPGE_getVersion Lib "gogo.dll" Alias "MPGE_getVersionVB" (ByRef vercode As Integer, ByVal verstring As String) As Integer
    Declare Function MPGE_getUnitStates Lib "gogo.dll" Alias "MPGE_getUnitStatesVB" (ByRef nUnitCode As Integer) As Integer

    ''' <summary>
    ''' The values listed under each MC_ selector restart at zero. MC_INPDEV_FILE, MC_OUTDEV_FILE
    ''' and MC_MODE_MONO are all 0, and MC_INPDEV_STDIO, MC_OUTDEV_STDOUT and MC_MODE_STEREO are all
    ''' 1, so a value only has meaning next to its selector.
    ''' </summary>
    Public Const MC_INPUTFILE As Short = &H1
    Public Const MC_INPDEV_FILE As Short = &H0        ' Default
    Public Const MC_INPDEV_STDIO As Short = &H1
    Public Const MC_INPDEV_USERFUNC As Short = &H2

    Public Const MC_OUTPUTFILE As Short = &H2
    Public Const MC_OUTDEV_FILE As Short = &H0        ' Default
    Public Const MC_OUTDEV_STDOUT As Short = &H1
    Public Const MC_OUTDEV_USERFUNC As Short = &H2
    Public Const MC_OUTDEV_USERFUNC_WITHVBRTAG As Short = &H3

    ''' <summary>
    ''' The selector MC_ENCODEMODE is 3, the same number as MC_MODE_MSSTEREO and
    ''' MC_OUTDEV_USERFUNC_WITHVBRTAG. These are plain numbers, so the compiler cannot catch one
    ''' used in place of another.
    ''' </summary>
    Public Const MC_ENCODEMODE As Short = &H3
    Public Const MC_MODE_MONO As Short = &H0
    Public Const MC_MODE_STEREO As Short = &H1        ' Default
    Public Const MC_MODE_JOINT As Short = &H2
    Public Const MC_MODE_MSSTEREO As Short = &H3
    Public Const MC_MODE_DUALCHANNEL As Short = &H4
    ''' <summary>
    ''' The hex literals give MG_BITRATE 4, MC_OUTFREQ 6, MG_COUNT_FRAME 15, MC_VBR 18,
    ''' MC_VBRBITRATE 30, MC_ENCODE_QUALITY 36 and MC_ABR 37.
    ''' </summary>
    Public Const MG_BITRATE As Short = &H4
    Public Const MC_OUTFREQ As Short = &H6
    Public Const MG_COUNT_FRAME As Short = &HF
    Public Const MC_VBR As Short = &H12
    Public Const MC_VBRBITRATE As Short = &H1E
    Public Const MC_ENCODE_QUALITY As Short = &H24
    Public Const MC_ABR As Short = &H25

    Public Const MC_USEPSY As Short = &H8
    Public Const MC_USELPF16 As Short = &H9
    Public Const MC_EMPHASIS As Short = &H11


    ''' <summary>
    ''' Results 0 to 2 form a low group of their own, while the numbered errors run without gaps
    ''' from 10 to 24. Mixing hex and decimal literals does not change any value.
    ''' </summary>
    Public Const ME_NOERR As Short = &H0
    Public Const ME_EMPTYSTREAM As Short = &H1
    Public Const ME_HALTED As Short = &H2
    Public Const ME_INTERNALERROR As Short = 10
    Public Const ME_PARAMERROR As Short = 11         ' User Parameters Error.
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
    Public Const ME_WRITEERROR As Short = 24

#End Region

#Region "gogo.dll Struct"
    ''' <summary>
    ''' Backs lame_config.nVbrMethod. With no underlying type given, the enum is an Integer and
    ''' takes four bytes when that structure is marshaled; NONE is its only negative member.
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
    ''' Signature of a callback that receives a buffer pointer and its length, stored in
    ''' MCP_INPDEV_USERFUNC.pUserFunc.
    ''' </summary>
    Public Delegate Function dlgMCP_USERFUNC(ByVal Buf As IntPtr, ByVal BufLength As Integer) As Integer

    ''' <summary>
    ''' Under the default Ansi character set of StructLayout, each Char marshals as one byte and
    ''' each four-element array sits inline. The header is 4+4+4 bytes for the RIFF part, 4+4+16 for
    ''' the fmt chunk and 4+4 for the data chunk header, 44 bytes in all.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure WAVEHEADER
        '包括之后的文件长度，一般长度数值是NT-H-8字节;
        '=文件长度－１--//－8字节
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public RiffID As Char()
        Public RiffSize As Integer
        ''' <summary>
        ''' In the RIFF WAVE layout this tag is "WAVE" and the following FmtID is "fmt " with a
        ''' trailing space. For plain PCM, FmtSize is 16, the bytes from wFormatTag through
        ''' wBitsPerSample.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public WaveID As Char()
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public FmtID As Char()
        Public FmtSize As Integer
        Public wFormatTag As Short
        Public nChannels As Short
        Public nSamplesPerSec As Integer
        ''' <summary>
        ''' By the WAV format, nAvgBytesPerSec is nSamplesPerSec times nBlockAlign, and nBlockAlign
        ''' is nChannels times wBitsPerSample / 8. For 44100 Hz 16-bit stereo that gives 4 and
        ''' 176400.
        ''' </summary>
        Public nAvgBytesPerSec As Integer
        Public nBlockAlign As Short
        Public wBitsPerSample As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public DataID As Char()
        ''' <summary>
        ''' Byte length of the sample data after the header. For one second of 44100 Hz 16-bit
        ''' stereo it is 176400, making RiffSize 176400 + 36.
        ''' </summary>
        Public nDataBytes As Integer
    End Structure

    ''' <summary>
    ''' Carries the callback and stream description given to gogo through the matching
    ''' MPGE_setConfigureLong overload. A VB Structure without StructLayout is still sequential, so
    ''' field order is the layout.
    ''' </summary>
    Public Structure MCP_INPDEV_USERFUNC
        Public pUserFunc As dlgMCP_USERFUNC
        Public nSize As Integer
        Public nBit As Integer
        Public nFreq As Integer
        Public nChn As Integer
    End Structure

#End Region

#Region "OggVorbis Encoder/Decoder API"
    ''' <summary>
    ''' OutputFile is an inline 512-character buffer under the default Ansi set, so a longer path is
    ''' cut to 511 characters plus a null. Default packing puts three padding bytes after the
    ''' one-byte ManagementMode, so MinBitrate starts on a four-byte boundary.
    ''' </summary>
    Public Structure encode_info
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=512)> Public OutputFile As String
        Public ManagementMode As Byte
        Public MinBitrate As Integer
        Public NomBitrate As Integer
        Public MaxBitrate As Integer
        Public Quality As Single
    End Structure

    Public Structure in_wave_info
        Public SamplesPerSec As Integer
        Public BitPerSample As Integer
        Public Channels As Integer
    End Structure

    ''' <summary>
    ''' Both structures go by reference, so the library takes output settings and the input PCM
    ''' format in one call; Handle is then reused by the encode and close calls.
    ''' </summary>
    Declare Function kzOgg_Vorbis_EncoderInit Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr, ByRef ei As encode_info, ByRef iwi As in_wave_info) As Integer
    ''' <summary>
    ''' Takes both a buffer size and a sample count, so the caller must keep the two consistent with
    ''' the array it passes.
    ''' </summary>
    Declare Function kzOgg_Vorbis_EncoderEncode Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr, ByVal Buffer() As Short, ByVal BufferSize As Integer, ByVal SampleCount As Integer) As Integer
    Declare Function kzOgg_Vorbis_EncoderClose Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr) As Integer

    Declare Function kzOgg_Vorbis_DecoderInit Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr, ByVal OggPath As String, ByRef SamplingRate As Integer, ByRef Channels As Integer) As Integer
    ''' <summary>
    ''' Pointer receives decoded data held by the library and ByteSize its length.
    ''' kzOgg_Vorbis_DecoderClose takes the same Pointer variable along with the handle.
    ''' </summary>
    Declare Function kzOgg_Vorbis_DecoderDecode Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr, ByRef Pointer As IntPtr, ByRef ByteSize As Integer) As Integer
    Declare Function kzOgg_Vorbis_DecoderSetTimePosition Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr, ByVal NewMsec As Integer) As Integer
    Declare Function kzOgg_Vorbis_DecoderGetTimeLength Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr) As Integer
    Declare Function kzOgg_Vorbis_DecoderClose Lib "kzOggVorbis.dll" (ByRef Handle As IntPtr, ByRef Pointer As IntPtr) As Integer

#End Region

#Region "MCI API"
    ''' <summary>
    ''' This Windows MCI call writes the text for an MCI error code into lpstrBuffer, so the string
    ''' passed must have room for uLength characters, for example Space(256) with uLength 256.
    ''' </summary>
    Declare Function mciGetErrorString Lib "winmm.dll" Alias "mciGetErrorStringA" (ByVal dwError As Integer, ByVal lpstrBuffer As String, ByVal uLength As Integer) As Integer
    ''' <summary>
    ''' Sends one MCI command string and returns zero on success, or an error code that
    ''' mciGetErrorString can turn into text. Reply text goes to lpstrReturnString, limited by
    ''' uReturnLength.
    ''' </summary>
    Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As Integer, ByVal hwndCallback As Integer) As Integer
#End Region

#Region "kzTvq API"
    ''' <summary>
    ''' Channels come before SamplingRate here, the reverse of the kzAPE and kzFLAC init calls, so
    ''' arguments must follow each declaration's own order.
    ''' </summary>
    Declare Function tvqEncoderInit Lib "kzTvq.dll" (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal OutTvqPath As String, ByVal Channels As Integer, ByVal SamplingRate As Integer, ByVal Bitrate As Integer, ByVal N_CAN As Integer) As Integer
    ''' <summary>
    ''' No length is passed, so the library decides how many values it reads from the array, and the
    ''' array must be at least that long.
    ''' </summary>
    Declare Function tvqEncoderEncode Lib "kzTvq.dll" (ByRef Handle As IntPtr, ByVal Buffer() As Short) As Integer
    Declare Function tvqEncoderClose Lib "kzTvq.dll" (ByRef Handle As IntPtr) As Integer

    ''' <summary>
    ''' BufSize comes back from init, while tvqDecoderDecode fills only a pointer. Unlike the kzAPE,
    ''' Ogg, WMA and MAD decoders, tvqDecoderClose takes no pointer.
    ''' </summary>
    Declare Function tvqDecoderInit Lib "kzTvq.dll" (ByRef Handle As IntPtr, ByVal TvqPath As String, ByRef SamplingRate As Integer, ByRef Channels As Integer, ByRef BufSize As Integer) As Integer
    Declare Function tvqDecoderDecode Lib "kzTvq.dll" (ByRef Handle As IntPtr, ByRef pBuffer As IntPtr) As Integer
    Declare Function tvqDecoderSetTimePosition Lib "kzTvq.dll" (ByRef Handle As IntPtr, ByVal NewPos As Integer) As Integer
    Declare Function tvqDecoderGetTimeLength Lib "kzTvq.dll" (ByRef Handle As IntPtr) As Integer
    Declare Function tvqDecoderClose Lib "kzTvq.dll" (ByRef Handle As IntPtr) As Integer
#End Region

#Region "kzWMA API"
    ''' <summary>
    ''' The output path arrives as a raw byte array, so converting the string to bytes, with any
    ''' terminating zero, is the caller's job. The marshaler adds nothing to a Byte array.
    ''' </summary>
    Declare Function WMAEncoderInit Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr, ByVal Sampling As Integer, ByVal Channels As Integer, ByVal encMode As Integer, ByVal encPara1 As Integer, ByVal encPara2 As Integer, ByVal OutFile() As Byte) As Integer
    ''' <summary>
    ''' Preprocess and WriteSample share one signature, each with its own Begin and End export, and
    ''' all of them take the same ClassHandle variable.
    ''' </summary>
    Declare Function WMAEncoderPreprocess Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr, ByVal Sample() As Short, ByVal Size As Integer) As Integer
    Declare Function WMAEncoderWriteSample Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr, ByVal Sample() As Short, ByVal Size As Integer) As Integer
    Declare Function WMAEncoderClose Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr) As Integer
    Declare Function WMAEncoderBeginWrite Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr) As Integer
    Declare Function WMAEncoderEndWrite Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr) As Integer
    Declare Function WMAEncoderBeginPreprocess Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr) As Integer
    Declare Function WMAEncoderEndPreprocess Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr) As Integer


    ''' <summary>
    ''' StreamNumber comes back by reference and is then passed by value to WMADecoderDecode, so the
    ''' value from init must be kept alongside the handle.
    ''' </summary>
    Declare Function WMADecoderInit Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr, _
        ByVal WMAFile() As Byte, ByRef SamplingRate As Integer, ByRef Channels As Integer, ByRef StreamNumber As Integer) As Integer
    ''' <summary>
    ''' pBuffer receives a native pointer, and WMADecoderClose takes that pointer back together with
    ''' the handle.
    ''' </summary>
    Declare Function WMADecoderDecode Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr, ByVal StreamNumber As Integer, ByRef pBuffer As IntPtr) As Integer 'Return Bytesize
    Declare Function WMADecoderGetTimeLength Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr) As Integer
    Declare Function WMADecoderSetTimePosition Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr, ByVal NewMSec As Integer) As Integer
    Declare Function WMADecoderClose Lib "kzWMA.dll" (ByRef ClassHandle As IntPtr, ByRef pBuffer As IntPtr) As Integer

#End Region

#Region "kzAvi API for Avi2Wav and VideoCDRipping"
    ''' <summary>
    ''' None of the kzAvi calls takes a handle, so the position, end point and stop calls all act on
    ''' state held inside the library.
    ''' </summary>
    Declare Function AviReader_WritePCM Lib "kzAvi.dll" (ByVal InFile As String, ByVal OutFile As String) As Integer
    Declare Function AviReader_GetEndPoint Lib "kzAvi.dll" () As Integer
    Declare Function AviReader_GetCurrentPos Lib "kzAvi.dll" () As Integer
    Declare Sub AviReader_Stop Lib "kzAvi.dll" ()

    ''' <summary>
    ''' The a2w_ names are aliases bound to the same four exports as the AviReader_ declarations
    ''' above, so either set reaches the same code. This one also marks both paths as ANSI strings.
    ''' </summary>
    Declare Function a2w_RipPcmWave Lib "kzAvi.dll" Alias "AviReader_WritePCM" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal InFile As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal OutFile As String) As Integer
    Declare Function a2w_GetMaximPos Lib "kzAvi.dll" Alias "AviReader_GetEndPoint" () As Integer
    Declare Function a2w_GetCurrentPos Lib "kzAvi.dll" Alias "AviReader_GetCurrentPos" () As Integer
    Declare Sub a2w_RippingStop Lib "kzAvi.dll" Alias "AviReader_Stop" ()
#End Region

#Region "kzLAME API"
    ''' <summary>
    ''' Boolean fields marshal as four-byte values by default, and nVbrMethod as a four-byte enum,
    ''' so only nQuality, a Short at the end, is narrower. Field order is the layout LameEncoderInit
    ''' receives.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure lame_config
        ' Reserver_bps(kbps) = 1000 * dwLAMENominalBitrate(kbps) 
        Public dwSampleRate As Integer         ' 16000   48000	     //'s/ps
        Public dwReSampleRate As Integer       ' down sampling sample rate
        Public nMode As Integer             ' BE_MP3_MODE_STEREO   	     0;    // BE_MP3_MODE_STEREO, BE_MP3_MODE_JSTEREO..	
        Public dwBitrate As Integer            ' 1000 * dwBitrate (kbps)
        Public dwMaxBitrate As Integer         ' 1000 * dwMaxBitrate (kbps)
        Public dwMpegVersion As Integer        ' MPEG-1 or MPEG-2 (1 == 1 || dwMpegVersion == 0);
        Public dwPsyModel As Integer           ' NOT USED:  must be zero 
        Public dwEmphasis As Integer           ' DON'T use emphasis 
        Public bPrivate As Boolean
        Public bCRC As Boolean
        Public bCopyright As Boolean
        Public bOriginal As Boolean
        Public bWriteVBRHeader As Boolean
        Public bEnableVBR As Boolean
        Public nVBRQuality As Integer          ' If [ 0,  9], then use NEW VBR CODE, (nQuality>0&&nQuality<10)
        'dwVbrAbr_bps = 1000 * dwVbrAbr_kbps(kbps)
        Public dwVbrAbr_bps As Integer         ' 48000  220500 0 == default 
        Public nVbrMethod As VBRMETHOD         ' VBR_METHOD_DEFAULT
        Public bNoRes As Boolean               ' DISABLE Bit reservoir 
        Public bStrictIso As Boolean           ' // bEnableVBR == 1
        Public nQuality As Short               '  0...9   // [0,2]:High, [3,5]:Normal, [6,9]:Fast Quality
    End Structure

    ''' <summary>
    ''' The configuration goes by reference and the output path as ANSI; the Handle passed here is
    ''' reused by the encode and close calls.
    ''' </summary>
    Declare Function LameEncoderInit Lib "kzLAME.dll" (ByRef Handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal OutFile As String, ByRef LameConfig As lame_config) As Integer
    Declare Function LameEncoderClose Lib "kzLAME.dll" (ByRef Handle As IntPtr) As Integer
    ''' <summary>
    ''' The length parameter is named in bytes while the array holds two-byte Shorts, so the two
    ''' counts differ by a factor of two: 1152 Shorts are 2304 bytes.
    ''' </summary>
    Declare Function LameEncoderEncode Lib "kzLAME.dll" (ByRef Handle As IntPtr, ByVal Buffer() As Short, ByVal ByteSize As Integer) As Integer

    ''' <summary>
    ''' Values for lame_config.nMode. They differ from gogo's MC_MODE_ numbers, where stereo is 1
    ''' and mono 0 rather than 0 and 3, so the two groups cannot be swapped.
    ''' </summary>
    Public Const BE_MP3_MODE_STEREO As Integer = 0
    Public Const BE_MP3_MODE_JSTEREO As Integer = 1
    Public Const BE_MP3_MODE_DUALCHANNEL As Integer = 2
    Public Const BE_MP3_MODE_MONO As Integer = 3
#End Region

#Region "kzMAD API"
    ''' <summary>
    ''' Init reports time length and block size along with the format. kzMAD_decode takes ByteSize
    ''' by value, while the Ogg decoder receives its size by reference.
    ''' </summary>
    Declare Function kzMAD_init Lib "kzMAD.dll" (ByRef Handle As IntPtr, ByVal MpgFile As String, ByRef SamplingRate As Integer, ByRef Channels As Integer, ByRef TimeLength As Integer, ByRef BlockSize As Integer) As Integer
    Declare Function kzMAD_decode Lib "kzMAD.dll" (ByRef Handle As IntPtr, ByRef Pointer As IntPtr, ByVal ByteSize As Integer) As Integer
    Declare Function kzMAD_GetTimeLength Lib "kzMAD.dll" (ByRef Handle As IntPtr) As Integer
    Declare Function kzMAD_SetPosition Lib "kzMAD.dll" (ByRef Handle As IntPtr, ByVal NewMSec As Integer) As Integer
    Declare Function kzMAD_close Lib "kzMAD.dll" (ByRef Handle As IntPtr, ByRef Pointer As IntPtr) As Integer
#End Region

#Region "kzAkRip API"
    ''' <summary>
    ''' The drive list comes back as a native pointer plus its size.
    ''' </summary>
    Declare Function kzAkRip_GetCDList Lib "kzAkRip.dll" (ByRef List As IntPtr, ByRef ListSize As Integer) As Integer
    Declare Function kzAkRip_OpenCD Lib "kzAkRip.dll" (ByRef handle As IntPtr, ByVal DriveIndex As Integer, ByVal MaxNumFrames As Integer, ByVal JitterON As Integer) As Integer
    Declare Function kzAkRip_GetTrackAdrs Lib "kzAkRip.dll" (ByRef handle As IntPtr, ByVal TrackNum As Integer) As Integer
    Declare Function kzAkRip_GetTrackNum Lib "kzAkRip.dll" (ByRef handle As IntPtr) As Integer
    'int __declspec(dllexport) kzAkRip_ReadFrames(HANDLE handle, int StartFrame, int FrameNum, int* byteSize, void** Buffer);
    Declare Function kzAkRip_ReadFrames Lib "kzAkRip.dll" (ByVal handle As IntPtr, ByVal StartFrame As Integer, ByVal FrameNum As Integer, ByRef byteSize As Integer, ByRef Buffer As IntPtr) As Integer
    ''' <summary>
    ''' Each of the four ID bytes comes back through its own ByRef Byte argument.
    ''' </summary>
    Declare Function kzAkRip_GetDiskID Lib "kzAkRip.dll" (ByRef handle As IntPtr, ByRef Id1 As Byte, ByRef Id2 As Byte, ByRef Id3 As Byte, ByRef Id4 As Byte) As Integer ' online FreeDB ID 
    Declare Function kzAkRip_ResetOverlap Lib "kzAkRip.dll" (ByRef handle As IntPtr) As Integer
    Declare Function kzAkRip_CloseCD Lib "kzAkRip.dll" (ByRef handle As IntPtr) As Integer
#End Region

#Region "kzDirectX API"
    ''' <summary>
    ''' As with the WMA calls, the path arrives as a byte array prepared by the caller.
    ''' </summary>
    Declare Function kzDxPlayer_FileOpen Lib "kzDirectX.dll" (ByRef handle As IntPtr, ByVal bytWFilePath() As Byte) As Integer
    Declare Function kzDxPlayer_Play Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Declare Function kzDxPlayer_Stop Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Declare Function kzDxPlayer_Pause Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Declare Function kzDxPlayer_SetPosition Lib "kzDirectX.dll" (ByRef handle As IntPtr, ByVal NewPos As Integer) As Integer
    Declare Function kzDxPlayer_GetPosition Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Declare Function kzDxPlayer_GetPlayStatus Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Declare Function kzDxPlayer_GetLength Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Declare Function kzDxPlayer_GetVolume Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
    Declare Function kzDxPlayer_SetVolume Lib "kzDirectX.dll" (ByRef handle As IntPtr, ByVal VolPercent As Integer) As Integer
    Declare Function kzDxPlayer_FileClose Lib "kzDirectX.dll" (ByRef handle As IntPtr) As Integer
#End Region

#Region "kzFLAC API"
    ''' <summary>
    ''' The last five arguments mirror FLAC_ENCODER_PARAMETER field for field, including MidSide and
    ''' ModelSearch as single bytes, so a filled structure can be passed member by member.
    ''' </summary>
    Declare Function kzFLAC_EncoderInit Lib "kzFLAC.dll" (ByRef handle As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal outpath As String, ByVal SamplingRate As Integer, ByVal BitsPerSample As Integer, ByVal Channels As Integer, ByVal LPC As Integer, ByVal BlockSize As Integer, ByVal MidSide As Byte, ByVal ModelSearch As Byte, ByVal RiceOrder As Integer) As Integer
    Declare Function kzFLAC_EncoderProcess Lib "kzFLAC.dll" (ByRef handle As IntPtr, ByVal Buffer() As Short, ByVal NumSamples As Integer) As Integer
    Declare Function kzFLAC_EncoderClose Lib "kzFLAC.dll" (ByRef handle As IntPtr) As Integer

    ''' <summary>
    ''' The format comes back through the ByRef outputs. kzFLAC_DecoderDecodeSamples then fills a
    ''' native pointer and reports the samples read in ReadedSamples.
    ''' </summary>
    Declare Function kzFLAC_DecoderInit Lib "kzFLAC.dll" (ByRef handle As IntPtr, ByVal StrInPath As String, ByRef SamplingRate As Integer, ByRef BitsPerSample As Integer, ByRef Channels As Integer) As Integer
    Declare Function kzFLAC_DecoderDecodeSamples Lib "kzFLAC.dll" (ByRef handle As IntPtr, ByRef Buffer As IntPtr, ByRef ReadedSamples As Integer) As Integer
    Declare Function kzFLAC_DecoderGetTimeLength Lib "kzFLAC.dll" (ByRef handle As IntPtr) As Integer
    Declare Function kzFLAC_DecoderClose Lib "kzFLAC.dll" (ByRef handle As IntPtr) As Integer
    Declare Function kzFLAC_DecoderSetPosition Lib "kzFLAC.dll" (ByRef handle As IntPtr, ByVal NewPos As Integer) As Integer

    ''' <summary>
    ''' Fields declared with Dim in a Structure are Public.
    ''' </summary>
    Public Structure FLAC_ENCODER_PARAMETER
        Dim LPC As Integer
        Dim BlockSize As Integer
        Dim MidSide As Byte
        Dim ModelSearch As Byte
        Dim RiceOrder As Integer
    End Structure

#End Region

    ''' <summary>
    ''' BitDepth and Channels are Short, while the native init calls take Integer; VB widens them on
    ''' the call, so values pass unchanged.
    ''' </summary>
    Public Structure AudioFormat
        Dim SamplingRate As Integer
        Dim BitDepth As Short
        Dim Channels As Short
    End Structure

    ''' <summary>
    ''' Members take the default values 0 through 10 in order, so inserting one in the middle
    ''' renumbers every member after it.
    ''' </summary>
    Public Enum AudioFormatType
        Wave
        MpegAudio
        MpegAudioGOGO
        WindowsMedia
        OggVorbis
        TwinVQ
        MonkeysAudio
        Midi
        Avi
        CDAudio
        FLAC
    End Enum


    ''' <summary>
    ''' Get AudioFormatType from path.
    ''' </summary>
    ''' <param name="Path">Path of file to be checked</param>
    ''' <returns>Audio format type</returns>
    Function FilepathToAudioformat(ByVal Path As String) As AudioFormatType
        ' Taking Mid from one past the last dot yields the extension, and LCase makes the match
        ' case-insensitive: C:\Music\Song.MP3 gives "mp3" and MpegAudio. With no dot, InStrRev
        ' returns 0 and the whole path is compared. A dot only in a folder name, as in
        ' C:\a.b\file, gives "b\file", which matches nothing.
        Select Case LCase(Mid(Path, InStrRev(Path, ".") + 1))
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
            Case Else
                ' Err.Raise throws for any other extension, so callers must handle error number
                ' -1000 rather than test a result. MpegAudioGOGO is never produced, because every
                ' MPEG extension maps to MpegAudio.
                Err.Raise(-1000)
        End Select
    End Function

    ''' <summary>
    ''' Convert format name to corresponding format type
    ''' </summary>
    ''' <param name="FormatName">Formatname found in Tooloptions file.</param>
    Function FormatnameToAudioformat(ByVal FormatName As String) As AudioFormatType
        ' Names must equal one of these strings, including the spaces and the apostrophe in
        ' Monkey'sAudio. Midi, Avi and CDAudio have no name here and raise error -1000 like any
        ' unknown name.
        Select Case FormatName
            Case "Mp3 (LAME)"
                Return AudioFormatType.MpegAudio
            Case "Mp3 (GOGO)"
                Return AudioFormatType.MpegAudioGOGO
            Case "Monkey'sAudio"
                Return AudioFormatType.MonkeysAudio
            Case "Wave"
                Return AudioFormatType.Wave
            Case "OggVorbis"
                Return AudioFormatType.OggVorbis
            Case "TwinVQ"
                Return AudioFormatType.TwinVQ
            Case "WindowsMediaAudio V9"
                Return AudioFormatType.WindowsMedia
            Case "FLAC"
                Return AudioFormatType.FLAC
            Case Else
                Err.Raise(-1000)
        End Select
    End Function

    'Convert audioformat to format name for tooloption file
    ''' <summary>
    ''' Convert audio format type to format name for Tooloption.tlo file.
    ''' </summary>
    Function AudioformatToFormatName(ByVal FormatType As AudioFormatType) As String
        ' Only Monkey'sAudio, OggVorbis, TwinVQ, Wave and FLAC map back unchanged through
        ' FormatnameToAudioformat; "MpegAudio", "WMA", "AVI", "AudioCD" and "Midi" are not among
        ' its names. MpegAudioGOGO matches no case here, so the function returns Nothing for it.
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
        End Select
    End Function

End Module
