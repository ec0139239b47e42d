' Puts several audio decoders behind one block-by-block interface that returns 16-bit PCM as
' arrays of Short. Init picks a backend from the source format, opens the input and reports rate,
' channels, bit depth, block size and a progress maximum, then caches that format. DecodeBlock,
' GetTimeLength, Seek and Close each dispatch on the stored format to the matching native calls or
' to the Wave reader. All routines share the native handle, the output pointer that native
' decoders fill, the end-of-stream flag and, for audio CD, the current sector address. Init must
' run first, and Close releases the backend.
Imports System.Runtime.InteropServices

Public Class AudioBlockDecoder
    Private PcmReader As WaveReadWriter
    ''' <summary>
    ''' Set by the FLAC and Monkey's Audio routines once the last block has been delivered, so that
    ''' the next call reports end of stream. Init and Seek clear it.
    ''' </summary>
    Private EndFlag As Boolean = False

    Public UsedByPlayer As Boolean = False
    ''' <summary>
    ''' Resolves message keys to text. Every error string Init returns is built through it,
    ''' including the one in the outer Catch, so it must be assigned before Init runs.
    ''' </summary>
    Public LangReaderRead As ConverterModule.LangReaderReadDelegate
    Private p_SourceFormat As ConverterModule.AudioFormatType
    Private p_AudioFormat As ConverterModule.AudioFormat
    ''' <summary>
    ''' Extra value reported at init. Monkey's Audio divides by it when sizing blocks, and WMA
    ''' passes it to each decode call.
    ''' </summary>
    Private p_DecPara1 As Integer

    Private p_CD_TrackStartAdrs As Integer
    Private p_CD_TrackEndAdrs As Integer
    Private p_CD_CurAdrs As Integer
    ''' <summary>
    ''' Number of CD sectors requested per read. At 75 sectors per second, 26 sectors is about 347
    ''' ms of audio.
    ''' </summary>
    Private p_CD_ReadFrames As Integer = 26

    ''' <summary>
    ''' Native decoder instance for the active format. Close tests it against zero to decide whether
    ''' anything is open.
    ''' </summary>
    Private p_ClassHandle As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Receives the address of decoded output from native calls. The decode routines copy from it
    ''' into managed arrays right after each call.
    ''' </summary>
    Private pPointer As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Track length reported by KzTLA_getInfo, which GetTimeLength returns unchanged.
    ''' </summary>
    Private p_Length As Integer   'only for KzT

    ''' <summary>
    ''' Acts on whichever thread calls it, not on a thread owned by this class, so it only affects
    ''' decoding when set from the decoding thread.
    ''' </summary>
    Public Property Priority() As System.Threading.ThreadPriority
        Set(ByVal Value As System.Threading.ThreadPriority)
            System.Threading.Thread.CurrentThread.Priority = Value
        End Set
        Get
            Return System.Threading.Thread.CurrentThread.Priority
        End Get
    End Property
    ''' <summary>
    ''' Returns localized text describing a failure. The ByRef parameters carry back the stream
    ''' format, and ProgressMax is the total that DecodeBlock's Progress counts toward for formats
    ''' whose units agree.
    ''' </summary>
    Public Function Init(ByVal SourceFormat As ConverterModule.AudioFormatType, ByVal InPath As String, ByRef DecRate As Integer, ByRef DecChannels As Integer, ByRef DecBitDepth As Integer, ByRef BlockSize As Integer, ByRef DecPara1 As Integer, Optional ByRef ProgressMax As Integer = 0) As String
        Dim errStr As String
        Dim lngTime As Long

        ' Cleared so that an instance whose previous stream ended can start decoding again.
        EndFlag = False
        p_SourceFormat = SourceFormat
        Try
            Select Case SourceFormat

                Case ConverterModule.AudioFormatType.KzTLA
                    ' A zero result means the file could not be opened, and Exit Select skips the
                    ' info query.
                    If KzTLA_Init(p_ClassHandle, InPath) = 0 Then
                        errStr = LangReaderRead.Invoke("Err.FailedOpenFile")
                        Exit Select
                    End If
                    KzTLA_getInfo(p_ClassHandle, DecRate, DecBitDepth, DecChannels, lngTime)
                    p_Length = lngTime
                    errStr = ""
                'FLAC########################################
                Case ConverterModule.AudioFormatType.FLAC
                    ' A positive result becomes the progress maximum; zero or a negative result is
                    ' a failure.
                    Dim ret As Integer = kzFLAC_DecoderInit(p_ClassHandle, InPath, DecRate, DecBitDepth, DecChannels)

                    If ret > 0 Then
                        ProgressMax = ret
                        errStr = ""
                    Else
                        errStr = LangReaderRead.Invoke("Err.FailedOpenFile")
                    End If

                	'MPEG-Audio########################################
                Case ConverterModule.AudioFormatType.MpegAudio
                    ' A result of 0 is success, and -1 and -2 select different messages. Any other
                    ' value leaves no message set.
                    Select Case kzMAD_init(p_ClassHandle, InPath, DecRate, DecChannels, ProgressMax, BlockSize)
                        Case 0   'success
                            DecBitDepth = 16
                            BlockSize *= 4

                        Case -1  'Err. Datei nicht gefunden
                            errStr = LangReaderRead.Invoke("Err.FailedOpenFile")
                        Case -2
                            errStr = LangReaderRead.Invoke("Err.GetMp3Info")
                    End Select
                'Ogg Vorbis########################################
                Case ConverterModule.AudioFormatType.OggVorbis
                    DecBitDepth = 16
                    ProgressMax = kzOgg_Vorbis_DecoderInit(p_ClassHandle, InPath, DecRate, DecChannels)
                    If ProgressMax <= 0 Then
                        'Fehler!
                        errStr = LangReaderRead.Invoke("Err.InitVorbisDecoder")
                    End If
                    ' Scales the decoder's count into bytes so it matches DecodeBlockVorbis, which
                    ' adds bytes to Progress. For example, 1,000,000 at 16-bit stereo gives
                    ' 1,000,000 × 2 × 2 = 4,000,000. This line also runs after a failure.
                    ProgressMax = ProgressMax * (DecBitDepth / 8) * DecChannels


                'Monkey's####################################################

                Case ConverterModule.AudioFormatType.MonkeysAudio
                    ' Returns the progress maximum and fills DecPara1. DecodeBlockAPE later
                    ' divides by DecPara1, so decoding needs it to be nonzero.
                    ProgressMax = kzAPE_InitDecomp(p_ClassHandle, InPath, DecRate, DecBitDepth, DecChannels, DecPara1)
                    If ProgressMax <= 0 Then
                        'Fehler!
                        errStr = LangReaderRead.Invoke("Err.InitApeDecoder")
                        Exit Select
                    End If
                'AIFF/ PCM Wave########################################
                Case ConverterModule.AudioFormatType.Wave
                    PcmReader = New WaveReadWriter
                    PcmReader.LangReaderRead = LangReaderRead
                    ' ReadOpen returns the error text directly. FileLength becomes the maximum for
                    ' the FilePos values that DecodeBlockPcmWave reports as progress.
                    errStr = PcmReader.ReadOpen(InPath, DecRate, DecChannels, DecBitDepth)
                    ProgressMax = PcmReader.FileLength
                'WMA########################################

                Case ConverterModule.AudioFormatType.WindowsMedia
                    Dim ret As Integer
                    Try
                        ' The path is sent as UTF-16 bytes with an explicit terminating null
                        ' character. A negative result is appended to the message as an error
                        ' code, and Exit Try skips storing it. DecBitDepth is set to 16 afterwards
                        ' even on failure.
                        ret = WMADecoderInit(p_ClassHandle, System.Text.Encoding.Unicode.GetBytes(InPath & vbNullChar), DecRate, DecChannels, DecPara1)
                        If ret < 0 Then
                            errStr = LangReaderRead.Invoke("Err.InitWmaDecoder") & " Type:" & ret
                            Exit Try
                        Else
                            ProgressMax = ret
                        End If
                    Catch
                        errStr = LangReaderRead.Invoke("Err.InitWmaDecoder") & " Type:x"
                    End Try
                    DecBitDepth = 16

                'TwinVQ########################################

                Case ConverterModule.AudioFormatType.TwinVQ
                    Dim ret As Integer
                    Dim twinKpbs As Integer
                    Try
                        ' A positive result is the bit rate in kbps; -1 through -5 are error
                        ' codes.
                        ret = tvqDecoderInit(p_ClassHandle, InPath, DecRate, DecChannels, BlockSize)
                        DecBitDepth = 16
                        twinKpbs = ret
                        ' Each error case leaves the Try, so the length estimate below runs only
                        ' for other results. It turns file size into seconds using the bit rate,
                        ' then multiplies by samples per second across channels. A 100,000-byte
                        ' file at 20 kbps is 100000 / 2500 = 40 s, and 40 × 44100 × 2 = 3,528,000,
                        ' the unit DecodeBlockTwinVQ adds to Progress. A result of 0 makes the
                        ' divisor zero, CInt fails on the infinite quotient, and the Catch reports
                        ' the init error.
                        Select Case ret 'error codes or return kpbs!
                            Case -1
                                errStr = LangReaderRead.Invoke("Err.InitTvqDecoder") & " (" & LangReaderRead.Invoke("Err.FailedOpenFile") & ")"
                                Exit Try
                            Case -2
                                errStr = LangReaderRead.Invoke("Err.InitTvqDecoder") & " (" & LangReaderRead.Invoke("Err.BrokenHeader") & ")"
                                Exit Try
                            Case -3
                                errStr = LangReaderRead.Invoke("Err.InitTvqDecoder") & " (" & LangReaderRead.Invoke("Err.InitTvqMgr") & ")"
                                Exit Try
                            Case -4
                                errStr = LangReaderRead.Invoke("Err.InitTvqDecoder")
                                Exit Try
                            Case -5
                                errStr = LangReaderRead.Invoke("Err.InitTvqDecoder") & " (" & LangReaderRead.Invoke("Err.BrokenStream") & ")"
                                Exit Try
                        End Select
                        'compute length
                        ProgressMax = CInt((New System.IO.FileInfo(InPath).Length) / (twinKpbs * 1000 / 8) * (DecRate * DecChannels))
                    Catch
                        errStr = LangReaderRead.Invoke("Err.InitTvqDecoder")
                    End Try
                        'CDDA########################################
                Case ConverterModule.AudioFormatType.CDAudio
                    ' The drive number is the single digit at index 2 of InPath.
                    Dim cdDrive As Integer = CInt(InPath.Substring(2, 1))
                    Dim regTrackStartAdrs, regTrackEndAdrs As Integer
                    ' Reads the digits between ":\Track" and the first "." as a one-based track
                    ' number and makes it zero-based. For "CD0:\Track05.cda" the colon is at 3, so
                    ' the text starts at 10 with length (12 - 3) - 7 = 2, giving "05" and track
                    ' index 4.
                    Dim trackNum As Integer = CInt(CDbl(InPath.Substring((InPath.IndexOf(":") + ":\Track".Length), (InPath.IndexOf(".") - InPath.IndexOf(":")) - ":\Track".Length)) - 1)
                    Dim mode As Integer = 0
                    If UsedByPlayer Then mode = 0   'was 1 for exsact but its not working with cd+
                    ' Zero means the drive opened. The track's end is taken as the start address
                    ' of the next track.
                    If kzAkRip_OpenCD(p_ClassHandle, cdDrive, p_CD_ReadFrames, mode) = 0 Then
                        regTrackStartAdrs = kzAkRip_GetTrackAdrs(p_ClassHandle, trackNum)
                        regTrackEndAdrs = kzAkRip_GetTrackAdrs(p_ClassHandle, trackNum + 1)
                        If regTrackStartAdrs >= 0 And regTrackEndAdrs > 0 Then
                            DecBitDepth = 16
                            DecChannels = 2
                            DecRate = 44100
                            p_CD_TrackStartAdrs = regTrackStartAdrs
                            p_CD_TrackEndAdrs = regTrackEndAdrs
                            p_CD_CurAdrs = p_CD_TrackStartAdrs
                            ' CD progress is counted in sectors, the same unit RipCDTrack adds.
                            ProgressMax = regTrackEndAdrs - regTrackStartAdrs
                        Else
                            errStr = LangReaderRead.Invoke("Err.FailedReadTOC")
                        End If
                    Else
                        errStr = LangReaderRead.Invoke("Err.CannotOpenCDDrive")
                    End If

                ' These formats have no branch here, so the outputs stay as the caller passed
                ' them.
                Case ConverterModule.AudioFormatType.MpegAudioGOGO
                Case ConverterModule.AudioFormatType.Midi
                Case ConverterModule.AudioFormatType.Avi

            End Select

        Catch ex As Exception
            ' Any exception from a branch becomes an error message, and the format values below
            ' are still cached.
            errStr = LangReaderRead.Invoke("Err.Unknown") & "[" & ex.Message & "]"
        End Try
        ' Cached for the decode routines, which size buffers and compute progress from them. They
        ' are stored even when opening failed.
        p_AudioFormat.BitDepth = DecBitDepth
        p_AudioFormat.Channels = DecChannels
        p_AudioFormat.SamplingRate = DecRate
        p_DecPara1 = DecPara1
        Return errStr
    End Function

    ''' <summary>
    ''' Returns 0 when buffer holds a new block and 1 at end of stream; the FLAC and Monkey's Audio
    ''' routines return -1 on a decoder error. buffer is replaced by a new array sized to the
    ''' decoded data. Progress is in a format-specific unit: bytes, samples, sectors, milliseconds
    ''' or file position.
    ''' </summary>
    Public Function DecodeBlock(ByRef buffer() As Short, ByVal BlockSize As Integer, Optional ByRef Progress As Integer = 0) As Integer
        Select Case p_SourceFormat
            Case ConverterModule.AudioFormatType.KzTLA '=============================
                Return DecodeBlockKzT(buffer, BlockSize, Progress)
            Case ConverterModule.AudioFormatType.Wave  '=============================
                Return DecodeBlockPcmWave(buffer, BlockSize, Progress)
            Case ConverterModule.AudioFormatType.WindowsMedia '=============================
                Return DecodeBlockWMA(buffer, BlockSize, Progress)
            Case ConverterModule.AudioFormatType.TwinVQ '=============================
                Return DecodeBlockTwinVQ(buffer, BlockSize, Progress)
            Case ConverterModule.AudioFormatType.MonkeysAudio  '=============================
                Return DecodeBlockAPE(buffer, BlockSize, Progress)
            Case ConverterModule.AudioFormatType.OggVorbis   '=============================
                Return DecodeBlockVorbis(buffer, BlockSize, Progress)
            Case ConverterModule.AudioFormatType.MpegAudio  '=============================
                Return DecodeBlockMPEG(buffer, BlockSize, Progress)
            Case ConverterModule.AudioFormatType.CDAudio   '=============================
                ' CD reads ignore BlockSize; each call reads at most p_CD_ReadFrames sectors.
                Return RipCDTrack(buffer, Progress)
            Case ConverterModule.AudioFormatType.FLAC   '=============================
                Return DecodeBlockFLAC(buffer, BlockSize, Progress)
        End Select
    End Function

    ''' <summary>
    ''' CD length is computed here in milliseconds; other formats return what their decoder reports.
    ''' Exceptions are swallowed, and formats without a branch return 0.
    ''' </summary>
    Public Function GetTimeLength() As Integer
        Try
            Select Case p_SourceFormat
                Case ConverterModule.AudioFormatType.Wave
                    Return PcmReader.GetTimeLength
                Case ConverterModule.AudioFormatType.OggVorbis
                    Return kzOgg_Vorbis_DecoderGetTimeLength(p_ClassHandle)
                Case ConverterModule.AudioFormatType.MonkeysAudio
                    Return kzAPE_GetTimeLength(p_ClassHandle)
                Case ConverterModule.AudioFormatType.MpegAudio
                    Return kzMAD_GetTimeLength(p_ClassHandle)
                Case ConverterModule.AudioFormatType.TwinVQ
                    Console.WriteLine(tvqDecoderGetTimeLength(p_ClassHandle))
                    Return tvqDecoderGetTimeLength(p_ClassHandle)
                Case ConverterModule.AudioFormatType.WindowsMedia
                    Return WMADecoderGetTimeLength(p_ClassHandle)
                Case ConverterModule.AudioFormatType.CDAudio
                    ' 75 sectors make one second. For example, 22,500 sectors × 1000 / 75 =
                    ' 300,000 ms.
                    Return ((p_CD_TrackEndAdrs - p_CD_TrackStartAdrs) * 1000) / 75 '=Sektoren/75 -> Seks  *1000 -> msec
                Case ConverterModule.AudioFormatType.FLAC
                    Return kzFLAC_DecoderGetTimeLength(p_ClassHandle)
                Case ConverterModule.AudioFormatType.KzTLA
                    Return p_Length
                Case ConverterModule.AudioFormatType.MpegAudioGOGO
                Case ConverterModule.AudioFormatType.Midi
                Case ConverterModule.AudioFormatType.Avi
            End Select
        Catch
        End Try
    End Function

    ''' <summary>
    ''' NewPos goes unchanged to each decoder, and errors are ignored. Clearing EndFlag lets a
    ''' stream that had ended decode again after seeking back.
    ''' </summary>
    Public Sub Seek(ByVal NewPos As Integer)
        'newPos milliseconds
        EndFlag = False
        Try
            Select Case p_SourceFormat
                Case ConverterModule.AudioFormatType.Wave
                    PcmReader.SetTimePosition(NewPos)
                Case ConverterModule.AudioFormatType.OggVorbis
                    kzOgg_Vorbis_DecoderSetTimePosition(p_ClassHandle, NewPos)
                Case ConverterModule.AudioFormatType.MonkeysAudio
                    kzAPE_SetTimePosition(p_ClassHandle, NewPos)
                Case ConverterModule.AudioFormatType.MpegAudio
                    kzMAD_SetPosition(p_ClassHandle, NewPos)
                Case ConverterModule.AudioFormatType.TwinVQ
                    tvqDecoderSetTimePosition(p_ClassHandle, NewPos)
                Case ConverterModule.AudioFormatType.WindowsMedia
                    WMADecoderSetTimePosition(p_ClassHandle, NewPos)
                Case ConverterModule.AudioFormatType.CDAudio
                    ' Converts milliseconds to sectors from the track start. For example, 2000 ms
                    ' is 2 × 75 = 150 sectors in, and the result is clamped to the track end.
                    Dim N As Integer = p_CD_TrackStartAdrs + ((NewPos / 1000) * 75)
                    If N > p_CD_TrackEndAdrs Then N = p_CD_TrackEndAdrs
                    p_CD_CurAdrs = N
                Case ConverterModule.AudioFormatType.FLAC
                    kzFLAC_DecoderSetPosition(p_ClassHandle, NewPos)
                    kzFLAC_DecoderSetPosition(p_ClassHandle, NewPos)
                Case ConverterModule.AudioFormatType.KzTLA
                    KzTLA_Seek(p_ClassHandle, NewPos)

                Case ConverterModule.AudioFormatType.MpegAudioGOGO
                Case ConverterModule.AudioFormatType.Midi
                Case ConverterModule.AudioFormatType.Avi

            End Select
        Catch
        End Try

    End Sub

    Public Function Close() As Integer
        ' Runs only when a native handle or a Wave reader exists. Most branches return the native
        ' close result directly. Wave and Monkey's Audio fall through, clear the handle and return
        ' 0. Any exception is written to the console and reported as -1000.
        If Not p_ClassHandle.Equals(IntPtr.Zero) Or PcmReader IsNot Nothing Then
            Try
                Select Case p_SourceFormat
                    Case ConverterModule.AudioFormatType.Wave
                        PcmReader.ReadClose()
                        PcmReader = Nothing
                    Case ConverterModule.AudioFormatType.WindowsMedia
                        Return WMADecoderClose(p_ClassHandle, pPointer)
                    Case ConverterModule.AudioFormatType.TwinVQ
                        Return tvqDecoderClose(p_ClassHandle)
                    Case ConverterModule.AudioFormatType.MonkeysAudio
                        kzAPE_FreeDecomp(p_ClassHandle, pPointer)
                    Case ConverterModule.AudioFormatType.OggVorbis
                        Return kzOgg_Vorbis_DecoderClose(p_ClassHandle, pPointer)
                    Case ConverterModule.AudioFormatType.MpegAudio
                        Return kzMAD_close(p_ClassHandle, pPointer)
                    Case ConverterModule.AudioFormatType.CDAudio
                        Return kzAkRip_CloseCD(p_ClassHandle)
                    Case ConverterModule.AudioFormatType.FLAC
                        Return kzFLAC_DecoderClose(p_ClassHandle)
                    Case ConverterModule.AudioFormatType.KzTLA
                        KzTLA_Close(p_ClassHandle)
                        Return 0
                End Select
                p_ClassHandle = IntPtr.Zero
            Catch ex As Exception
                Console.WriteLine(ex.HelpLink)
                Console.WriteLine(ex.InnerException)
                Console.WriteLine(ex.Message)
                Console.WriteLine(ex.Source)
                Console.WriteLine(ex.StackTrace)
                Console.WriteLine(ex.TargetSite)
                Return -1000
            End Try
        End If
    End Function

#Region "Decode Block Functions"

    ''' <summary>
    ''' Returns 1 when KzTLA_Process reports no data. Otherwise Size2 32-bit values are copied from
    ''' pPointer and narrowed one by one; CShort throws OverflowException for a value outside
    ''' -32768..32767. BlockSize and Progress are not used.
    ''' </summary>
    Private Function DecodeBlockKzT(ByRef pBuffer() As Short, ByVal BlockSize As Integer, ByRef Progress As Integer) As Integer
        Dim Size, Size2 As Integer
        Dim t() As Integer
        Size = KzTLA_Process(p_ClassHandle, pPointer, Size2)
        If Size = 0 Then Return 1
        ReDim t(Size2 - 1)
        Marshal.Copy(pPointer, t, 0, Size2)
        ReDim pBuffer(t.Length - 1)
        For i As Integer = 0 To t.Length - 1
            pBuffer(i) = CShort(t(i))
        Next
        Return 0

    End Function

    Private Function DecodeBlockFLAC(ByRef pBuffer() As Short, ByVal BlockSize As Integer, ByRef Progress As Integer) As Integer
        Dim s As Integer
        ' The previous call delivered the block flagged as last, so this call reports the end and
        ' clears the flag.
        If EndFlag Then EndFlag = False : Return 1
        s = kzFLAC_DecoderDecodeSamples(p_ClassHandle, pPointer, BlockSize)
        If Not s < 0 Then
            ' A block is BlockSize samples per channel, so 4096 stereo samples become 8192 Shorts.
            ' Progress grows by the per-channel count.
            ReDim pBuffer(BlockSize * p_AudioFormat.Channels - 1)
            Marshal.Copy(pPointer, pBuffer, 0, pBuffer.Length)
            Progress += BlockSize
            ' A result of 1 marks this block as the last one.
            If s = 1 Then EndFlag = True
            Return 0
        Else
            Return -1
        End If
    End Function

    Private Function DecodeBlockMPEG(ByRef pBuffer() As Short, ByVal BlockSize As Integer, ByRef Progress As Integer) As Integer
        Dim s As Integer
        s = kzMAD_decode(p_ClassHandle, pPointer, BlockSize)

        If s > 0 Then 'auch negativ, bei Fehler!
            ' s is a byte count, so the Short count is s divided by bytes per sample. Progress
            ' adds milliseconds: 17,640 bytes at 44,100 Hz stereo is 17640 / 176400 = 0.1 s, which
            ' adds 100.
            ReDim pBuffer((s / (p_AudioFormat.BitDepth / 8)) - 1)
            Marshal.Copy(pPointer, pBuffer, 0, pBuffer.Length)
            Progress += (s / (p_AudioFormat.SamplingRate * p_AudioFormat.Channels * (p_AudioFormat.BitDepth / 8))) * 1000
            Return 0
        Else
            Return 1
        End If
    End Function

    Private Function DecodeBlockVorbis(ByRef pBuffer() As Short, ByVal BlockSize As Integer, ByRef Progress As Integer) As Integer
        Dim s As Integer
        Dim size As Integer

        size = BlockSize * 2  'Blocksize einfach:2 als Shorts!

        ' Any nonzero result is treated as end of stream. Progress grows by the byte count,
        ' matching the byte-scaled maximum from Init.
        s = kzOgg_Vorbis_DecoderDecode(p_ClassHandle, pPointer, size)
        If s = 0 Then
            ReDim pBuffer(size / 2 - 1)
            Marshal.Copy(pPointer, pBuffer, 0, pBuffer.Length)
            Progress += size
            Return 0
        Else
            Return 1
        End If
    End Function

    Private Function DecodeBlockAPE(ByRef pBuffer() As Short, ByVal BlockSize As Integer, ByRef Progress As Integer) As Integer
        Dim s As Integer
        Dim size As Integer
        Dim buffer2() As Byte

        ' Bytes requested per call. For example, BlockSize 4096 with DecPara1 4 at 16 bits gives
        ' 1024 × 2 = 2048.
        size = CInt((BlockSize / p_DecPara1) * (p_AudioFormat.BitDepth / 8))
        If EndFlag Then Return 1
        s = kzAPE_Decompress(p_ClassHandle, pPointer, size)
        If s = 0 Then
            ' Zero delivered bytes after a successful call means the stream is exhausted.
            If size = 0 Then Return 1   'Completed
            ' Turns delivered bytes back into a sample count. Continuing the example, 4 × 2048 / 2
            ' = 4096 Shorts.
            ReDim pBuffer(CInt(((p_DecPara1 * size) / (p_AudioFormat.BitDepth / 8)) - 1))

            If p_AudioFormat.BitDepth = 16 Then
                Marshal.Copy(pPointer, pBuffer, 0, CInt((p_DecPara1 * size) / (p_AudioFormat.BitDepth / 8)))
            ElseIf p_AudioFormat.BitDepth = 24 Then
                ReDim buffer2(pBuffer.Length * 3 - 1)
                Marshal.Copy(pPointer, buffer2, 0, buffer2.Length)

                For i As Integer = 0 To pBuffer.GetUpperBound(0)
                    ' Keeps the upper two bytes of each little-endian 24-bit sample.
                    pBuffer(i) = BitConverter.ToInt16(buffer2, i * 3 + 1)
                Next
            Else
                ReDim buffer2(pBuffer.GetUpperBound(0))
                Marshal.Copy(pPointer, buffer2, 0, buffer2.Length)

                For i As Integer = 0 To buffer2.Length - 1
                    ' 8-bit samples are unsigned around 128. Subtracting 128 and scaling by 256
                    ' maps 0..255 onto -32768..32512, so 200 becomes 18432.
                    pBuffer(i) = CShort((buffer2(i) - 128) * 256)
                Next
            End If

            ' A short read means the stream ended inside this block. The flag makes the next call
            ' return 1 without decompressing.
            If size <> (BlockSize / p_DecPara1) * (p_AudioFormat.BitDepth / 8) Then EndFlag = True
        Else
            Return -1
        End If
        ' Progress counts source bytes: the Short count times bytes per source sample.
        Progress += (pBuffer.Length) * (p_AudioFormat.BitDepth / 8)
        Return s
    End Function

    Private Function DecodeBlockPcmWave(ByRef pBuffer() As Short, ByVal BlockSize As Integer, ByRef Progress As Integer) As Integer
        ' Progress is set to the reader's file position rather than accumulated, so it stays
        ' consistent after Seek. A Nothing buffer means there is no more data.
        pBuffer = PcmReader.ReadData(BlockSize)
        Progress = PcmReader.FilePos
        If pBuffer Is Nothing Then
            Return 1
        End If
        Return 0
    End Function

    Private Function DecodeBlockWMA(ByRef pBuffer() As Short, ByVal BlockSize As Integer, ByRef Progress As Integer) As Integer
        Dim ret As Integer
        ret = WMADecoderDecode(p_ClassHandle, p_DecPara1, pPointer)

        ' Results below 10 count as end of stream. Otherwise the byte count is halved into Shorts,
        ' and Progress adds milliseconds: 17,640 bytes give 8,820 Shorts, and at 44,100 Hz stereo
        ' 8820 / 88200 × 1000 = 100.
        If ret < 10 Then
            Return 1
        Else
            ret = ret / 2
            ReDim pBuffer(ret - 1)
            Marshal.Copy(pPointer, pBuffer, 0, pBuffer.Length)
            Progress += (ret / (p_AudioFormat.SamplingRate * p_AudioFormat.Channels)) * 1000  'in ms
        End If
        Return 0
    End Function

    Private Function DecodeBlockTwinVQ(ByRef pBuffer() As Short, ByVal BlockSize As Integer, ByRef Progress As Integer) As Integer
        Dim ret As Integer

        ret = tvqDecoderDecode(p_ClassHandle, pPointer)

        ' Any nonzero result ends decoding. On 0, BlockSize Shorts are copied, and Progress grows
        ' by that count.
        If ret Then
            Return 1
        Else
            ReDim pBuffer(BlockSize - 1)
            Marshal.Copy(pPointer, pBuffer, 0, pBuffer.Length)
            Progress += BlockSize
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Reads from p_CD_CurAdrs and returns 1 once the current address reaches the track end.
    ''' </summary>
    Private Function RipCDTrack(ByRef pBuffer() As Short, ByRef Progress As Integer) As Integer
        Dim size As Integer
        Dim toRead As Integer = p_CD_ReadFrames
        ' Clamps the last read to the track end. With 10 sectors left, toRead becomes 10 instead
        ' of 26.
        If (p_CD_CurAdrs + toRead) > p_CD_TrackEndAdrs Then toRead = p_CD_TrackEndAdrs - p_CD_CurAdrs
        If toRead = 0 Or p_CD_TrackEndAdrs = p_CD_CurAdrs Then Return 1
        Dim s As Integer = kzAkRip_ReadFrames(p_ClassHandle, p_CD_CurAdrs, toRead, size, pPointer) 'doesn't work on cd+ >:-(
        ' On success s sectors were read and size bytes returned. A 16-bit stereo CD sector is
        ' 2352 bytes, so 26 sectors give 61,152 bytes, or 30,576 Shorts.
        If s >= 0 And Not size <= 1 Then
            p_CD_CurAdrs += s
            Progress += s

            ReDim pBuffer(size \ 2 - 1)
            Marshal.Copy(pPointer, pBuffer, 0, pBuffer.Length)
        Else
            ' After a failed or too-small read, whatever the buffer holds is copied when possible;
            ' otherwise a two-element buffer is returned. The address still advances by toRead, so
            ' decoding moves past the failing sectors rather than retrying them.
            Try 'cdplus
                ReDim pBuffer(size \ 2 - 1)
                Marshal.Copy(pPointer, pBuffer, 0, pBuffer.Length)
            Catch
                ReDim pBuffer(1)
            End Try
            p_CD_CurAdrs += toRead
            Progress += toRead

        End If
        Return 0
    End Function

#End Region

End Class
