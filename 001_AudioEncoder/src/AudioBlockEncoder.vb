''' <summary>
''' Wraps several audio encoder back ends behind one block-by-block interface, picked by the output
''' format passed to Init. Init stores the format and parameters, opens the chosen encoder and
''' returns a message on failure. For two-pass WMA, PreEncodeBlock and ClosePreprocess handle the
''' first pass. EncodeBlock sends each block of 16-bit samples to the matching private method, and
''' Close flushes queued data and releases the encoder. GOGO and TwinVQ queue samples in BufSpooler,
''' because their encoders take input in amounts that don't match the caller's blocks.
''' </summary>
Public Class AudioBlockEncoder
    Private PcmWriter As WaveReadWriter
    Private BufSpooler As BufferSpooler

    Private p_OutputFormat As AudioFormatType
    Private p_AudioFormat As AudioFormat

    Private p_EncPassCount As Integer
    Private p_EncPara1 As Integer
    Private p_EncPara2 As Integer
    Private p_EncPara3 As Integer

    ''' <summary>
    ''' Encoder handle that the FLAC, APE, LAME, Vorbis, TwinVQ and WMA calls share from Init
    ''' through Close.
    ''' </summary>
    Private p_ClassHandle As IntPtr

    ''' <summary>
    ''' EncPara3 is ByRef because TwinVQ writes a positive init result back to the caller. Any
    ''' exception is caught and turned into a message string.
    ''' </summary>
    Public Function Init(ByVal OutputFormat As AudioFormatType, _
                         ByVal OutPath As String, ByVal EncRate As Integer, _
                         ByVal EncChannels As Integer, ByVal EncBitDepth As Integer, _
                         ByVal BlockSize As Integer, _
                         ByVal EncPara1 As Integer, ByRef EncPara2 As Integer, ByRef EncPara3 As Integer, _
                         ByRef EncParaObj As Object, ByRef EncPassCount As Integer) As String
        'Init == GO ==
        p_OutputFormat = OutputFormat
        p_AudioFormat.BitDepth = EncBitDepth
        p_AudioFormat.Channels = EncChannels
        p_AudioFormat.SamplingRate = EncRate
        p_EncPassCount = EncPassCount
        p_EncPara1 = EncPara1
        p_EncPara2 = EncPara2
        p_EncPara3 = EncPara3
        Dim Ret As Integer
        Try
            Select Case OutputFormat
                Case AudioFormatType.FLAC
                    ' FLAC
                    Dim EncPara As FLAC_ENCODER_PARAMETER
                    ' EncParaObj must hold a FLAC_ENCODER_PARAMETER here, or the conversion throws
                    ' and the Catch returns the unknown-error text.
                    EncPara = EncParaObj
                    Ret = kzFLAC_EncoderInit(p_ClassHandle, OutPath, EncRate, EncBitDepth, EncChannels, _
                                             EncPara.LPC, EncPara.BlockSize, EncPara.MidSide, _
                                             EncPara.ModelSearch, EncPara.RiceOrder)
                    If Ret <> 0 Then Return "FLACEncoder Error:" & Ret

                Case AudioFormatType.MonkeysAudio
                    ' APE
                    Call kzAPE_InitComp(p_ClassHandle, OutPath, EncRate, EncBitDepth, EncChannels, 1073741824, EncPara1)

                Case AudioFormatType.MpegAudioGOGO
                    GogoUserSetting.nBit = EncBitDepth
                    GogoUserSetting.nChn = EncChannels
                    GogoUserSetting.nFreq = EncRate
                    ' The encoder pulls its input through Gogo_Callback rather than being handed
                    ' samples, and a size of -1 leaves that size to the encoder.
                    GogoUserSetting.nSize = -1 'auto
                    GogoUserSetting.pUserFunc = AddressOf Gogo_Callback

                    ' The spooler stores added blocks so the callback can hand out exactly the
                    ' amount the encoder asks for.
                    BufSpooler = New BufferSpooler()
                    BufSpooler.Create()

                    MPGE_initializeWork()
                    MPGE_setConfigureLong(MC_INPUTFILE, MC_INPDEV_USERFUNC, GogoUserSetting)
                    MPGE_setConfigureStrings(MC_OUTPUTFILE, MC_OUTDEV_FILE, OutPath)
                    MPGE_detectConfigure()

                Case AudioFormatType.MpegAudio
                    ' LAME
                    Dim LameConfig As lame_config
                    LameConfig = EncParaObj
                    Ret = LameEncoderInit(p_ClassHandle, OutPath, LameConfig)
                    If Ret < 0 Then Return LangReaderRead("Err.InitLame")

                Case AudioFormatType.OggVorbis
                    ' OggVorbis
                    Dim vorbis_Info As encode_info
                    Dim wavinfo_Info As in_wave_info
                    ' For Vorbis, EncParaObj is an array holding the encode_info at index 0 and
                    ' the in_wave_info at index 1.
                    Dim oEncParaObj As Array = EncParaObj
                    vorbis_Info = oEncParaObj.GetValue(0)
                    wavinfo_Info = oEncParaObj.GetValue(1)
                    Ret = kzOgg_Vorbis_EncoderInit(p_ClassHandle, vorbis_Info, wavinfo_Info)
                    If Ret <> 0 Then Return LangReaderRead("Err.InitVorbisEncoder")
                Case AudioFormatType.Wave
                    PcmWriter = New WaveReadWriter()
                    PcmWriter.LangReaderRead = AddressOf PublicModule.LangReaderRead
                    ' For Wave, the writer's own WriteOpen result becomes the return value.
                    Return PcmWriter.WriteOpen(OutPath, EncRate, EncBitDepth, EncChannels)
                Case AudioFormatType.TwinVQ
                    BufSpooler = New BufferSpooler()
                    BufSpooler.Create()
                    Ret = tvqEncoderInit(p_ClassHandle, OutPath, EncChannels, EncPara2, EncPara1, EncPara3)
                    ' A positive result is kept as the TwinVQ chunk size: EncodeBlockTwinVQ and
                    ' Close both feed the encoder exactly p_EncPara3 samples per call.
                    If Ret > 0 Then
                        EncPara3 = Ret : p_EncPara3 = EncPara3
                    Else
                        Select Case Ret
                            Case 0 : Return ""
                            Case -1 : Return LangReaderRead("Err.InitTvqEncoder") & "(" & LangReaderRead("Err.FailedWriteFile") & ")"
                            Case -2 : Return LangReaderRead("Err.InitTvqEncoder")
                            Case -3 : Return LangReaderRead("Err.InitTvqEncoder") & "(" & LangReaderRead("Err.WriteHeader") & ")"
                            Case Else : Return LangReaderRead("Err.InitTvqEncoder") & "(" & LangReaderRead("Err.Unknown") & ")"
                        End Select
                    End If
                Case AudioFormatType.WindowsMedia
                    ' The path is passed as UTF-16 bytes with a terminating null character.
                    Ret = WMAEncoderInit(p_ClassHandle, EncRate, EncChannels, EncPara1, EncPara2, EncPara3, System.Text.Encoding.Unicode.GetBytes(OutPath & vbNullChar))
                    If Ret = 0 Then
                        Call WMAEncoderBeginWrite(p_ClassHandle)
                        ' With two passes, preprocessing also starts here. PreEncodeBlock feeds it
                        ' and ClosePreprocess ends it.
                        If EncPassCount = 2 Then Call WMAEncoderBeginPreprocess(p_ClassHandle)
                    Else
                        Select Case Ret
                            Case -10 : Return LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.Unknown") & ")"
                            Case 1 : Return LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.InitCOM") & ")"
                            Case 2 : Return LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.InitProfileMgr") & ")"
                            Case 3 : Return LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.CreateCustomProfile") & ")"
                            Case 4 : Return LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.InitStreamObj") & ")"
                            Case 5 : Return LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.UnknownCodec") & ")"
                            Case 90 : Return LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.NotSupportedBitrate") & "  " & EncRate & "Hz " & EncChannels & "ch)"
                            Case 100 : Return LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.WMAAddStream") & ")"
                            Case 110 : Return LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.InitWMAWriter") & ")"
                            Case 120 : Return LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.FailedWriteFile") & ")"
                            Case Else : Return LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.Unknown") & ")"
                        End Select
                    End If
                Case AudioFormatType.Midi
                Case AudioFormatType.Avi
                Case AudioFormatType.CDAudio
            End Select
        Catch
            ' Err.Description is included so the caller sees the underlying exception text.
            Return LangReaderRead("Err.Unknown") & "[" & Err.Description & "]"
        End Try
    End Function

    ''' <summary>
    ''' Only WMA has a preprocessing pass; for every other format nothing is done and the Integer
    ''' default 0 is returned.
    ''' </summary>
    Public Function PreEncodeBlock(ByRef Buffer() As Short) As Integer
        Try
            Select Case p_OutputFormat
                Case AudioFormatType.WindowsMedia
                    Return PreEncodeBlockWMA(Buffer)
            End Select
        Catch
            ' -1000 is the shared failure code for PreEncodeBlock, EncodeBlock, ClosePreprocess
            ' and Close.
            Return -1000
        End Try
    End Function

    ''' <summary>
    ''' Midi, Avi and CDAudio have no case here, so for them the function returns 0 without
    ''' encoding.
    ''' </summary>
    Public Function EncodeBlock(ByRef Buffer() As Short) As Integer
        Try
            Select Case p_OutputFormat
                Case AudioFormatType.MonkeysAudio
                    Return EncodeBlockAPE(Buffer)

                Case AudioFormatType.MpegAudio
                    Return EncodeBlockLAME(Buffer)

                Case AudioFormatType.MpegAudioGOGO
                    Return EncodeBlockGOGO(Buffer)

                Case AudioFormatType.WindowsMedia
                    Return EncodeBlockWMA(Buffer)

                Case AudioFormatType.Wave
                    Return EncodeBlockWave(Buffer)

                Case AudioFormatType.OggVorbis
                    Return EncodeBlockVorbis(Buffer)

                Case AudioFormatType.TwinVQ
                    Return EncodeBlockTwinVQ(Buffer)

                Case AudioFormatType.FLAC
                    Return EncodeBlockFLAC(Buffer)

            End Select
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return -1000
        End Try
    End Function

    ''' <summary>
    ''' Has no declared return type, so it returns Object. Ret stays 0 unless a two-pass WMA
    ''' preprocess is being ended.
    ''' </summary>
    Public Function ClosePreprocess()
        Dim Ret As Integer
        Try
            Select Case p_OutputFormat
                Case AudioFormatType.WindowsMedia
                    If p_EncPassCount >= 2 Then Ret = WMAEncoderEndPreprocess(p_ClassHandle)
            End Select
            Return Ret
        Catch
            Return -1000
        End Try
    End Function

    ''' <summary>
    ''' Only FLAC returns the close result; the other formats fall through and return 0.
    ''' </summary>
    Public Function Close() As Integer

        Try
            Select Case p_OutputFormat
                Case AudioFormatType.FLAC
                    ' FLAC
                    Return kzFLAC_EncoderClose(p_ClassHandle)

                Case AudioFormatType.MonkeysAudio
                    ' APE
                    Call kzAPE_FreeComp(p_ClassHandle)

                Case AudioFormatType.MpegAudio
                    ' LAME
                    Call LameEncoderClose(p_ClassHandle)

                Case AudioFormatType.MpegAudioGOGO
                    ' Drains the queue by running frames, which pull data through Gogo_Callback,
                    ' until the spooler is empty or MPGE_processFrame returns a true value.
                    Do While BufSpooler.BufferLength <> 0
                        If MPGE_processFrame() Then Exit Do
                    Loop
                    Call MPGE_closeCoder()

                    Call MPGE_endCoder()

                    BufSpooler.Clear()
                    BufSpooler = Nothing

                Case AudioFormatType.Wave
                    Call PcmWriter.WriterClose() : PcmWriter = Nothing

                Case AudioFormatType.WindowsMedia
                    Call WMAEncoderEndWrite(p_ClassHandle)
                    Call WMAEncoderClose(p_ClassHandle)

                Case AudioFormatType.OggVorbis
                    Call kzOgg_Vorbis_EncoderClose(p_ClassHandle)

                Case AudioFormatType.TwinVQ
                    Dim EncCount As Integer
                    Dim pBuffer() As Short
                    Do While True
                        ' Flushes whatever TwinVQ samples are left in chunks of p_EncPara3. A
                        ' short last chunk is grown with ReDim Preserve, which pads with zeros.
                        ' For example, with a chunk size of 2048 and 500 samples left, 1548 zeros
                        ' are appended.
                        If BufSpooler.AllBuffer Is Nothing Then Exit Do
                        EncCount = BufSpooler.GetBuffer(pBuffer, p_EncPara3)
                        If EncCount = 0 Then Exit Do
                        If EncCount <> p_EncPara3 Then ReDim Preserve pBuffer(p_EncPara3 - 1)
                        tvqEncoderEncode(p_ClassHandle, pBuffer)
                    Loop
                    BufSpooler.Clear()

                    tvqEncoderClose(p_ClassHandle)

                Case AudioFormatType.Midi
                Case AudioFormatType.Avi
                Case AudioFormatType.CDAudio
            End Select
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return -1000
        End Try
    End Function

    Private Function EncodeBlockFLAC(ByRef pBuffer() As Short) As Integer
        ' The sample count is per channel: a 4096-element stereo block gives 2048.
        Return kzFLAC_EncoderProcess(p_ClassHandle, pBuffer, pBuffer.Length / p_AudioFormat.Channels)
    End Function

    Private Function PreEncodeBlockWMA(ByRef pBuffer() As Short) As Integer
        ' The length is given in bytes, two per 16-bit sample.
        Return WMAEncoderPreprocess(p_ClassHandle, pBuffer, pBuffer.Length * 2)
    End Function

    Private Function EncodeBlockWMA(ByRef pBuffer() As Short) As Integer
        Return WMAEncoderWriteSample(p_ClassHandle, pBuffer, pBuffer.Length * 2)
    End Function

    Private Function EncodeBlockLAME(ByVal pBuffer() As Short) As Integer
        Return LameEncoderEncode(p_ClassHandle, pBuffer, pBuffer.Length)
    End Function

    Private Function EncodeBlockAPE(ByRef pBuffer() As Short) As Integer
        ' The call's result is not passed on, so this function always returns 0.
        Call kzAPE_Compress(p_ClassHandle, pBuffer, pBuffer.Length * 2) 'Bytes
    End Function

    Private Function EncodeBlockWave(ByRef pBuffer() As Short) As Integer
        '必要に応じて Int16 エンディアン変換をすること
        '(入力がビッグエンディアン - 出力がリトルエンディアン の時など)
        Call PcmWriter.WriteSamples(pBuffer)
        Return 0
    End Function

    Private Function EncodeBlockVorbis(ByRef pBuffer() As Short) As Integer
        ' Passes Length * 2 - 1, one less than the byte count, and the per-channel sample count
        ' computed the same way as for FLAC.
        Return kzOgg_Vorbis_EncoderEncode(p_ClassHandle, pBuffer, pBuffer.Length * 2 - 1, pBuffer.Length / p_AudioFormat.Channels)
    End Function

    ''' <summary>
    ''' Appends the block to the queue, then encodes full chunks only while more than p_EncPara3
    ''' samples are queued. With a chunk size of 1024 and 2500 queued, two chunks are encoded and
    ''' 452 samples wait for the next call or for Close. Exactly 1024 queued also waits. A nonzero
    ''' encoder result is returned at once.
    ''' </summary>
    Private Function EncodeBlockTwinVQ(ByVal pBuffer() As Short) As Integer
        Dim Ret As Integer, EncCount As Integer
        BufSpooler.AddBuffer(pBuffer)
        Do While True
            If BufSpooler.AllBuffer Is Nothing OrElse _
               BufSpooler.AllBuffer.Length <= p_EncPara3 Then Exit Do
            EncCount = BufSpooler.GetBuffer(pBuffer, p_EncPara3)
            Ret = tvqEncoderEncode(p_ClassHandle, pBuffer)
            If Ret = 0 Then Continue Do
            Return Ret
        Loop
    End Function

    ''' <summary>
    ''' Handshake flag between EncodeBlockGOGO and Gogo_Callback: it is set before each frame and
    ''' cleared by the callback.
    ''' </summary>
    Private p_WaitingForData As Boolean = False 'True Req データ待ち/False Enc処理中
    Private GogoUserSetting As MCP_INPDEV_USERFUNC
    Private Function EncodeBlockGOGO(ByVal pBuffer() As Short) As Integer
        Dim BufLen As Integer
        BufSpooler.AddBuffer(pBuffer)
        Do  'Loop until Add -> Enc_Progress end
            BufLen = BufSpooler.BufferLength
            p_WaitingForData = True
            MPGE_processFrame()
            ' Waits until Gogo_Callback clears p_WaitingForData, so MPGE_processFrame has to run the
            ' callback for this loop to end.
            Do While p_WaitingForData : Loop
            ' BufLen becomes the number of samples this frame consumed.
            BufLen -= BufSpooler.BufferLength
            ' Stops when a frame took nothing, or took more than is still queued. With 1800 queued
            ' and 1152 taken, 648 remain, so the loop ends and those 648 wait for the next block
            ' or Close.
            If BufLen = 0 OrElse BufLen > BufSpooler.BufferLength Then Exit Do
        Loop
    End Function
    Private Function Gogo_Callback(ByVal Buf As IntPtr, ByVal BufLength As Integer) As Integer
        ' With nothing queued, returns 1 without copying and clears the flag so the waiting loop
        ' can finish.
        If BufSpooler.BufferLength = 0 Then p_WaitingForData = False : Return 1

        'データが用意されたのでコピー
        Dim pBuffer() As Short
        ' BufLength is in bytes, so it is halved to get a sample count. The copy then uses the
        ' length of whatever GetBuffer returned.
        BufSpooler.GetBuffer(pBuffer, BufLength / 2)
        System.Runtime.InteropServices.Marshal.Copy(pBuffer, 0, Buf, pBuffer.Length)
        ' Clearing the flag releases the wait loop in EncodeBlockGOGO once the data is in the
        ' encoder's buffer.
        p_WaitingForData = False
        Return 0
    End Function
End Class
