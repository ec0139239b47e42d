' Converts one audio file into another format. AudioConvert parses the quality and effect strings
' into ConvParam and chooses an output path. MIDI or AVI sources are first rendered to a temporary
' WAV. Fixed-size sample blocks are then pulled from a decoder, run through an effector and pushed
' into an encoder. An optional first pass over the input either scans for the peak level or feeds
' a two-pass encoder, and the decoder is reopened after it so the final pass starts again from the
' top. Progress and status leave only through the ChangeProgress and ChangeStatus events, and the
' block loops call Application.DoEvents so that StopEncode, which only sets blnEncodeStop, is seen
' between blocks.
Imports System.IO

Public Class AudioConverterCore

    ''' <summary>
    ''' Raised for every status text, including error texts, through ChangeStatusMsg.
    ''' </summary>
    Public Event ChangeStatus(ByVal strMsg As String)
    ''' <summary>
    ''' Raised by ChangeProgressSub only when the whole-number percentage changes; it carries the
    ''' raw position and maximum rather than the percentage.
    ''' </summary>
    Public Event ChangeProgress(ByVal intValue As Integer, ByVal intMax As Integer)
    ''' <summary>
    ''' Rebuilt at the start of each AudioConvert call; SetEncodeQuality and the pass loops read and
    ''' write it.
    ''' </summary>
    Public ConvParam As ConverterParameter
    ''' <summary>
    ''' Carries the input and output paths to the AVI worker thread. The worker replaces it with a
    ''' one-element array holding its integer result, which RippingAVI reads back.
    ''' </summary>
    Private ThreadArg() As Object = Nothing

    ''' <summary>
    ''' Set only after a successful conversion, to the path the output finally ended up at.
    ''' </summary>
    Public OutputFileName As String
    Private m_SourceFile As String
    ''' <summary>
    ''' Signature matches ApeProgressCallBack.
    ''' </summary>
    Private Delegate Sub ApeProgressCallBackDelegate(ByVal Percentage_Done As Integer)
    ''' <summary>
    ''' Starts above any real percentage, so the first ChangeProgressSub call with a nonzero maximum
    ''' always raises the event.
    ''' </summary>
    Private iPercent As Integer = 200
    Private ApeKillFlag As Integer = 0
#Region "Struct ConverterParameter"
    ''' <summary>
    ''' Holds all settings for one conversion. DecFormat describes the decoded stream and EncFormat
    ''' the encoded one. EncPara1 to EncPara3 and EncParaObj carry format-specific settings built by
    ''' SetEncodeQuality, and an EncPassCount of 2 triggers the pre-encode pass. The Effects fields
    ''' hold the normalize target percentage, the largest sample magnitude found and the resulting
    ''' gain factor.
    ''' </summary>
    Public Structure ConverterParameter

        Public DecFormat As AudioFormat
        Public SourceFormat As AudioFormatType
        Public DecPara1 As Integer
        Public DecPara2 As Integer
        Public DecPara3 As Integer

        Public EncFormat As AudioFormat
        Public OutputFormat As AudioFormatType
        Public EncBitrate As Integer
        Public EncPara1 As Integer
        Public EncPara2 As Integer
        Public EncPara3 As Integer
        Public EncParaObj As Object
        Public EncPassCount As Integer

        Public ProgressMax As Integer
        Public ProgressPos As Integer
        Public BlockSize As Integer

        Public EffectsNormalize As Integer
        Public EffectsNormalizePeekPoint As Long
        Public EffectsNormalizePer As Single
        Public EffectsMixDown As Boolean

        Public InPath As String
        Public OutPath As String

    End Structure
#End Region

    Public ConvertingStatus As String
    Private ABDecoder As kzDecoderCore.AudioBlockDecoder = Nothing
    Private ABEncoder As AudioBlockEncoder = Nothing
    Private ABEffector As AudioBlockEffector = Nothing
    Private blnEncoding As Boolean = False
    ''' <summary>
    ''' Set by StopEncode and polled between blocks and during the MIDI and AVI waits; the
    ''' completion and error paths of AudioConvert clear it.
    ''' </summary>
    Private blnEncodeStop As Boolean = False
    Public NowEncoding As Boolean = False

    ''' <summary>
    ''' Quality has the form "&lt;format name&gt; [&lt;options&gt;]" and Effect holds
    ''' space-separated effect tokens in the UI language. Returns the localized completion text on
    ''' success and an error text otherwise, so the result is never empty either way.
    ''' </summary>
    Public Function AudioConvert(ByVal InPath As String, ByVal OutPath As String, _
                ByVal Quality As String, ByVal Effect As String) As String

        Dim sndin() As Int16 'raw data of readed
        ' MIDI and AVI sources are first rendered into this WAV next to the executable; both the
        ' success path and ErrorHandling delete it.
        Dim strTempFile As String = GetFolderName(Application.ExecutablePath) & "temp.wav"
        ' Takes the text after "[" and, on the next line, drops its last character, the closing
        ' "]". For "Name [CBR:192]" StrQty becomes "CBR:192", and the format name read further
        ' down is "Name", because the length InStr - 2 stops before the space in front of "[".
        Dim StrQty As String = Mid(Quality, InStr(Quality, "[") + 1)
        StrQty = Left(StrQty, Len(StrQty) - 1)
        Dim Effects() As String = Split(Effect, " ")
        Dim FinalOutPath As String = ""

        ConvParam = New ConverterParameter
        Dim strErr As String = ""

        'Checking and correcting of Parameter --------------------------
        ConvParam.BlockSize = 16384
        ConvParam.InPath = InPath
        ConvParam.OutPath = OutPath
        ConvParam.ProgressPos = 0
        'Checking and correcting of Parameter --------------------------
        If InPath.Substring(0, 2).ToUpper <> "CD" Then
            If File.Exists(InPath) = False Then
                Return LangReaderRead("Err.WrongPath")
            End If
        End If
        Try
            ' Both lookups share one Try, so an exception from either one reports
            ' Err.FailedGetFormat.
            ConvParam.SourceFormat = FilepathToAudioformat(InPath)
            ConvParam.OutputFormat = FormatnameToAudioformat(Mid(Quality, 1, InStr(Quality, "[") - 2))
        Catch
            Return LangReaderRead("Err.FailedGetFormat")
        End Try
        ' Checking and making folder of output -------------------------

        OutPath = OutPath.Replace("/", Path.DirectorySeparatorChar)
        ' Together with the previous replacement, this turns both slash kinds into the platform
        ' separator before the folder is created.
        OutPath = OutPath.Replace("\", Path.DirectorySeparatorChar)
        Try
            ' Only the parent directory is created here; the file itself is produced by the
            ' encoder. A path that FileInfo rejects lands in the Catch as Err.WrongPath.
            Dim OutFileInfo As New FileInfo(OutPath & "." & FormattypeToExtension(ConvParam.OutputFormat))
            Dim FolderInfo As DirectoryInfo = OutFileInfo.Directory
            If FolderInfo.Exists = False Then
                FolderInfo.Create()
            End If
            OutFileInfo = Nothing
        Catch
            Return LangReaderRead("Err.WrongPath")
        End Try
        ' Getting output filename --------------------------------------
        ConvParam.OutPath = Me.GetOutputFilePath(ConvParam.OutPath)
        ' An empty path means WriteMode 2 found an existing file (see GetOutputFilePath).
        If ConvParam.OutPath = "" Then
            strErr = LangReaderRead("Err.ExistFile")
            GoTo ErrorHandling
        End If
        ' When the chosen name is the plain one, encoding goes to a ".ae.converting.temp" file,
        ' and FinalOutPath keeps the final path. The temp file is moved into place only after a full
        ' success, so the source stays readable even when the input and output are the same file.
        ' Numbered names never match, so they are written directly.
        If ConvParam.OutPath = OutPath & "." & FormattypeToExtension(ConvParam.OutputFormat) Then
            FinalOutPath = ConvParam.OutPath
            ConvParam.OutPath = OutPath & ".ae.converting.temp"
        End If
        Try
            '-----------------------------------------------------------
            Select Case ConvParam.SourceFormat
                Case AudioFormatType.Midi
                    strErr = Me.RecordMidi(InPath, strTempFile)
                    If strErr <> "" Then Return "Midi Recorder (" & strErr & ")"
                Case AudioFormatType.Avi
                    strErr = Me.RippingAVI(InPath, strTempFile)
                    If strErr <> "" Then Return "Avi Reader (" & strErr & ")"
            End Select
            ' From here on the source is handled as a WAV at strTempFile. WaitToWhenFileIsFree
            ' runs before the decoder opens it.
            Select Case ConvParam.SourceFormat
                Case AudioFormatType.Midi, AudioFormatType.Avi
                    ConvParam.SourceFormat = AudioFormatType.Wave
                    InPath = strTempFile
                    ConvParam.InPath = InPath
                    WaitToWhenFileIsFree(InPath)
            End Select
        Catch e As Exception
            strErr = LangReaderRead("Err.Unknown") & "[" & e.Message & "]"
            GoTo ErrorHandling
        End Try

        ' Initialize Decoder and get source audioformat-----------------------
        Try
            ABDecoder = New kzDecoderCore.AudioBlockDecoder
            ABDecoder.LangReaderRead = AddressOf PublicModule.LangReaderRead
            ' ProgressMax goes to Init with the format fields and later serves as the maximum for
            ' every progress report in the block loops.
            strErr = ABDecoder.Init(ConvParam.SourceFormat, ConvParam.InPath, ConvParam.DecFormat.SamplingRate, _
                                    ConvParam.DecFormat.Channels, ConvParam.DecFormat.BitDepth, _
                                    ConvParam.BlockSize, ConvParam.DecPara1, ConvParam.ProgressMax)
            If strErr <> "" Then GoTo ErrorHandling
        Catch e As Exception
            strErr = LangReaderRead("Err.Unknown") & "[" & e.Message & "]"
            GoTo ErrorHandling
        End Try
        '---------------------------------------------------------------------

        ConvParam.EncFormat.BitDepth = 16
        ConvParam.EncFormat.Channels = ConvParam.DecFormat.Channels
        ConvParam.EncFormat.SamplingRate = ConvParam.DecFormat.SamplingRate

        ' Defaults to a single pass; SetEncodeQuality raises it to 2 for the two-pass WMA modes.
        ConvParam.EncPassCount = 1

        'Effects Check ------------------------------------------------------
        ABEffector = New AudioBlockEffector
        ConvParam.EffectsMixDown = False
        ConvParam.EffectsNormalize = 100
        ConvParam.EffectsNormalizePer = 1
        ConvParam.EffectsNormalizePeekPoint = 0
        For i As Integer = 0 To Effects.GetUpperBound(0)
            Try
                ' Mono output is requested for any source, but the mixdown effect is switched on
                ' only for a two-channel source. Other channel counts jump to EffChk_Bypass with
                ' EffectsMixDown still False.
                If Effects(i) = LangReaderRead("efct.Mixdown") Then
                    ConvParam.EncFormat.Channels = 1
                    If ConvParam.DecFormat.Channels <> 2 Then GoTo EffChk_Bypass
                    ConvParam.EffectsMixDown = True
                    ABEffector.EnableMixDownToMono = True
                ElseIf String.Compare(Effects(i), 0, LangReaderRead("efct.Normalize"), 0, LangReaderRead("efct.Normalize").Length) = 0 Then
                    ConvParam.EffectsNormalize = Replace(Mid(Effects(i), InStr(Effects(i), ":") + 1), "%", "")
                    ABEffector.EnableNormalize = True
                End If
EffChk_Bypass:
            Catch
            End Try
        Next
        '--------------------------------------------------------------------

        Try
            ' Must run after the channel and rate settings above. TwinVQ multiplies its value by
            ' the channel count, LAME picks mono mode from it and Ogg copies the format. It may
            ' also set EncPassCount and BitDepth, so it has to come before the encoder is created.
            strErr = SetEncodeQuality(StrQty)
            If strErr <> "" Then GoTo ErrorHandling
            ABEncoder = New AudioBlockEncoder
            strErr = ABEncoder.Init(ConvParam.OutputFormat, ConvParam.OutPath, ConvParam.EncFormat.SamplingRate, _
                        ConvParam.EncFormat.Channels, ConvParam.EncFormat.BitDepth, _
                        ConvParam.BlockSize, ConvParam.EncPara1, ConvParam.EncPara2, ConvParam.EncPara3, _
                        ConvParam.EncParaObj, ConvParam.EncPassCount)
            If strErr <> "" Then GoTo ErrorHandling
        Catch e As Exception
            strErr = LangReaderRead("Err.Unknown") & "[" & e.Message & "]"
            GoTo ErrorHandling
        End Try

        'Do PreProcessing(pass1) --------------------------------------------
        ' A first pass over the whole input is needed for a peak scan (normalize) or for a
        ' two-pass encoder. The decoder is reopened after each pass so the next one starts from
        ' the beginning.
        If ABEffector.EnableNormalize = True Or ConvParam.EncPassCount <> 1 Then
            Try
                ' blnDoPreProc means the encoder wants a pre-encode pass and blnDoNorm means a
                ' peak scan is needed. Normalize is switched off for the first pass so the scan
                ' sees unscaled samples, and it is restored before any block is scaled.
                Dim blnDoPreProc As Boolean = False
                Dim blnDoNorm As Boolean = False
                If ConvParam.EncPassCount = 2 Then blnDoPreProc = True
                If ABEffector.EnableNormalize = True Then blnDoNorm = True
                ABEffector.EnableNormalize = False
                If blnDoPreProc = True And blnDoNorm = False Then
                    ChangeStatusMsg(LangReaderRead("Msg.Preprocessing"))
                Else
                    ChangeStatusMsg(LangReaderRead("Msg.SearchPeek"))
                End If
' DecodeBlock returns 0 while it delivers a block and non-zero at the end; the GoTo loop repeats
' until then. When both kinds of pass are needed, this first pass is only the peak scan, and the
' encoder's pre-pass follows in Pass2.
DoPreProc:
                If ABDecoder.DecodeBlock(sndin, ConvParam.BlockSize, ConvParam.ProgressPos) = 0 Then
                    If blnDoPreProc = True And blnDoNorm = False Then
                        ' Normalize is off here, so only the other enabled effects such as mixdown
                        ' run, and the pre-encoder gets blocks in the same layout as the final
                        ' pass.
                        ABEffector.Effects(sndin, ConvParam.EffectsNormalizePer)
                        If ABEncoder.PreEncodeBlock(sndin) <> 0 Then
                            strErr = LangReaderRead("Err.Preprocess")
                            GoTo ErrorHandling
                        End If
                    ElseIf blnDoNorm = True Then
                        ABEffector.SearchPeekPoint(sndin, ConvParam.EffectsNormalizePeekPoint)
                    End If
                    ChangeProgressSub(ConvParam.ProgressPos, ConvParam.ProgressMax)
                    ' A stop during preprocessing closes the encoder's preprocess state before
                    ' going to ErrorHandling.
                    If blnEncodeStop = True Then
                        ABEncoder.ClosePreprocess()
                        strErr = LangReaderRead("Msg.StopByUser")
                        GoTo ErrorHandling
                    End If
                    ' DoEvents lets the UI handle input, including a StopEncode call, between
                    ' blocks.
                    Application.DoEvents()
                    GoTo DoPreProc
                End If
                ConvParam.ProgressPos = 0
                ' With no peak found, the factor is set directly instead of dividing by zero.
                If ConvParam.EffectsNormalizePeekPoint = 0 Then
                    ConvParam.EffectsNormalizePer = 100
                Else
                    Dim MaxVol As Integer
                    ' Gain = MaxVol / peak × target / 100. For a peak of 16384 and a 90% target,
                    ' that is 32767 / 16384 × 0.9 ≈ 1.8. A peak of 32768 can only come from
                    ' -32768, so it is scaled against 32768, giving exactly 1 × target for
                    ' full-scale negative input.
                    If ConvParam.EffectsNormalizePeekPoint < 32768.0# Then
                        MaxVol = 32767
                    Else
                        MaxVol = 32768
                    End If
                    ConvParam.EffectsNormalizePer = CSng(MaxVol / ConvParam.EffectsNormalizePeekPoint) * (ConvParam.EffectsNormalize / 100.0#)
                End If

                ' Reopening the decoder restarts the input from its first block for the next pass;
                ' ProgressPos was reset to 0 just above for the same reason.
                ABDecoder.Close()
                ABDecoder = Nothing
                ABDecoder = New kzDecoderCore.AudioBlockDecoder
                ABDecoder.LangReaderRead = AddressOf PublicModule.LangReaderRead
                strErr = ABDecoder.Init(ConvParam.SourceFormat, ConvParam.InPath, ConvParam.DecFormat.SamplingRate, _
                                        ConvParam.DecFormat.Channels, ConvParam.DecFormat.BitDepth, _
                                        ConvParam.BlockSize, ConvParam.DecPara1, ConvParam.ProgressMax)
                ABEffector.EnableNormalize = blnDoNorm
                ' Only when both were requested does this second preprocessing pass feed
                ' normalized blocks to the pre-encoder; the decoder is then reopened again for the
                ' final encode.
                If blnDoPreProc = True And blnDoNorm = True Then
                    ChangeStatusMsg(LangReaderRead("Msg.Preprocessing"))
Pass2:
                    If ABDecoder.DecodeBlock(sndin, ConvParam.BlockSize, ConvParam.ProgressPos) = 0 Then

                        ABEffector.Effects(sndin, ConvParam.EffectsNormalizePer)
                        If ABEncoder.PreEncodeBlock(sndin) <> 0 Then
                            strErr = LangReaderRead("Err.Preprocess")
                            GoTo ErrorHandling
                        End If

                        ChangeProgressSub(ConvParam.ProgressPos, ConvParam.ProgressMax)
                        If blnEncodeStop = True Then
                            ABEncoder.ClosePreprocess()
                            strErr = LangReaderRead("Msg.StopByUser")
                            GoTo ErrorHandling
                        End If
                        Application.DoEvents()
                        GoTo Pass2
                    End If
                    ConvParam.ProgressPos = 0
                    ABDecoder.Close()
                    ABDecoder = Nothing
                    ABDecoder = New kzDecoderCore.AudioBlockDecoder
                    ABDecoder.LangReaderRead = AddressOf PublicModule.LangReaderRead
                    strErr = ABDecoder.Init(ConvParam.SourceFormat, ConvParam.InPath, ConvParam.DecFormat.SamplingRate, _
                                            ConvParam.DecFormat.Channels, ConvParam.DecFormat.BitDepth, _
                                            ConvParam.BlockSize, ConvParam.DecPara1, ConvParam.ProgressMax)
                End If


                ' ClosePreprocess runs after every preprocessing path, including normalize-only
                ' runs. Exceptions from it are swallowed, and only a non-zero return counts as an
                ' error.
                Try
                    If ABEncoder.ClosePreprocess <> 0 Then
                        strErr = LangReaderRead("Err.EndPreprocess")
                        GoTo ErrorHandling
                    End If
                Catch
                End Try
            Catch e As Exception
                strErr = LangReaderRead("Err.Unknown") & "[" & e.Message & "]"
                GoTo ErrorHandling
            End Try
        End If
        'Do Encoding(pass2) ------------------------------------------------
        ChangeStatusMsg(LangReaderRead("Msg.Converting"))
        Try
Converting:
            ' Final pass: each decoded block gets the effects with the computed gain and is
            ' encoded. A non-zero DecodeBlock result means the input is exhausted and leads to
            ' ConvComp.
            If ABDecoder.DecodeBlock(sndin, ConvParam.BlockSize, ConvParam.ProgressPos) <> 0 Then
                GoTo ConvComp
            End If
            ABEffector.Effects(sndin, ConvParam.EffectsNormalizePer)
            If ABEncoder.EncodeBlock(sndin) <> 0 Then
                strErr = LangReaderRead("Err.Converting")
                GoTo ErrorHandling
            End If
            ChangeProgressSub(ConvParam.ProgressPos, ConvParam.ProgressMax)
            If blnEncodeStop = True Then
                strErr = LangReaderRead("Msg.StopByUser")
                GoTo ErrorHandling
            End If
            Application.DoEvents()
            GoTo Converting
ConvComp:
        Catch e As Exception
            strErr = LangReaderRead("Err.Unknown") & " [" & e.Message & "]"
            GoTo ErrorHandling
        End Try
        '-------------------------------------------------------------------
        ABEncoder.Close()
        ABDecoder.Close()

        ABEffector = Nothing
        ABEncoder = Nothing
        ABDecoder = Nothing

        FileDelete(strTempFile)
        ' The temp output is moved onto the plain name only now. Any file already at that name,
        ' which may be the source itself, is deleted first, because File.Move won't overwrite. If
        ' either step fails, the temp output is deleted and Err.MoveTempfile is returned.
        If FinalOutPath <> "" Then
            Try
                FileDelete(FinalOutPath)
                File.Move(ConvParam.OutPath, FinalOutPath)
                ConvParam.OutPath = FinalOutPath
            Catch
                FileDelete(ConvParam.OutPath)
                Return LangReaderRead("Err.MoveTempfile")
            End Try
        End If

        ChangeStatusMsg(LangReaderRead("Msg.Comp"))
        OutputFileName = ConvParam.OutPath
        blnEncodeStop = False
        GC.Collect()
        Return LangReaderRead("Msg.Comp")
' Shared by every failure and stop after the output path was chosen. The Close calls sit in Try
' blocks because either object may still be Nothing when the failure came before it was created.
ErrorHandling:
        blnEncodeStop = False
        Try
            ABDecoder.Close()
        Catch
        End Try
        Try
            ABEncoder.Close()
        Catch
        End Try
        ABEffector = Nothing
        ABEncoder = Nothing
        ABDecoder = Nothing

        FileDelete(strTempFile)
        ' The output is deleted only if its path differs from the input path, ignoring case, so
        ' this cleanup doesn't remove the source file.
        If Not ConvParam.InPath.ToLower.Equals(ConvParam.OutPath.ToLower) Then
            FileDelete(ConvParam.OutPath)
        End If
        ' The error text is also sent as the status message before it is returned.
        ChangeStatusMsg(strErr)
        Return strErr
    End Function

    ''' <summary>
    ''' Only sets the flag. Work stops at the next block, the next MIDI wait tick, or the next AVI
    ''' poll; the run it stops (or a run that ends first) clears it again, so the next run on this
    ''' converter goes ahead.
    ''' </summary>
    Public Sub StopEncode()
        blnEncodeStop = True
    End Sub

    ''' <summary>
    ''' Translates the option text Qty into ConvParam settings for the chosen output format. Only
    ''' the TwinVQ branch returns a text, for an unsupported rate. Every other path reaches End
    ''' Function and returns Nothing, which the VB string test &lt;&gt; "" in AudioConvert treats as
    ''' empty. Parsing failures throw into the caller's Try and surface as Err.Unknown.
    ''' </summary>
    Private Function SetEncodeQuality(ByVal Qty As String) As String
        Select Case ConvParam.OutputFormat
            Case AudioFormatType.FLAC
                ' The preset is chosen by the last character of Qty, 0 to 8. Any other digit
                ' leaves every field of the structure at zero, and a non-digit throws.
                Dim FLACPara As String = Qty.Substring(Qty.Length - 1, 1)
                Dim PreDefineStruct As FLAC_ENCODER_PARAMETER
                Select Case CInt(FLACPara)
                    Case 0
                        PreDefineStruct.BlockSize = 1152
                        PreDefineStruct.LPC = 0
                        PreDefineStruct.MidSide = 0
                        PreDefineStruct.ModelSearch = 0
                        PreDefineStruct.RiceOrder = 2
                    Case 1
                        PreDefineStruct.BlockSize = 1152
                        PreDefineStruct.LPC = 0
                        PreDefineStruct.MidSide = 1
                        PreDefineStruct.ModelSearch = 0
                        PreDefineStruct.RiceOrder = 2
                    Case 2
                        PreDefineStruct.BlockSize = 1152
                        PreDefineStruct.LPC = 0
                        PreDefineStruct.MidSide = 1
                        PreDefineStruct.ModelSearch = 0
                        PreDefineStruct.RiceOrder = 3
                    Case 3
                        PreDefineStruct.BlockSize = 4608
                        PreDefineStruct.LPC = 6
                        PreDefineStruct.MidSide = 1
                        PreDefineStruct.ModelSearch = 0
                        PreDefineStruct.RiceOrder = 3
                    Case 4
                        PreDefineStruct.BlockSize = 4608
                        PreDefineStruct.LPC = 8
                        PreDefineStruct.MidSide = 1
                        PreDefineStruct.ModelSearch = 0
                        PreDefineStruct.RiceOrder = 3
                    Case 5
                        PreDefineStruct.BlockSize = 4608
                        PreDefineStruct.LPC = 8
                        PreDefineStruct.MidSide = 1
                        PreDefineStruct.ModelSearch = 0
                        PreDefineStruct.RiceOrder = 3
                    Case 6
                        PreDefineStruct.BlockSize = 4608
                        PreDefineStruct.LPC = 8
                        PreDefineStruct.MidSide = 1
                        PreDefineStruct.ModelSearch = 0
                        PreDefineStruct.RiceOrder = 4
                    Case 7
                        PreDefineStruct.BlockSize = 4608
                        PreDefineStruct.LPC = 8
                        PreDefineStruct.MidSide = 1
                        PreDefineStruct.ModelSearch = 1
                        PreDefineStruct.RiceOrder = 6
                    Case 8
                        PreDefineStruct.BlockSize = 4608
                        PreDefineStruct.LPC = 12
                        PreDefineStruct.MidSide = 1
                        PreDefineStruct.ModelSearch = 1
                        PreDefineStruct.RiceOrder = 6
                End Select
                ConvParam.EncParaObj = PreDefineStruct

            Case AudioFormatType.TwinVQ

                ' Drops the last four characters of Qty and parses the rest as a number.
                ConvParam.EncPara1 = CType(Mid(Qty, 1, Len(Qty) - 4), Integer)
                ' Rate in whole kHz by integer division: 44100 → 44, 22050 → 22, 11025 → 11.
                ConvParam.EncPara2 = ConvParam.EncFormat.SamplingRate \ 1000
                ' Only these five rates are accepted. At 8 and 16 kHz the requested value is
                ' replaced outright. At 11 and 22 kHz it becomes one of two fixed values,
                ' depending on whether 40 was requested. At 44 kHz the request passes through
                ' unchanged.
                Select Case ConvParam.EncPara2
                    Case 8
                        ConvParam.EncPara1 = 8
                    Case 11
                        If ConvParam.EncPara1 = 40 Then
                            ConvParam.EncPara1 = 8
                        Else
                            ConvParam.EncPara1 = 10
                        End If
                    Case 16
                        ConvParam.EncPara1 = 16
                    Case 22
                        If ConvParam.EncPara1 = 40 Then
                            ConvParam.EncPara1 = 20
                        Else
                            ConvParam.EncPara1 = 24
                        End If
                    Case 44
                        ConvParam.EncPara1 = ConvParam.EncPara1
                    Case Else
                        Return LangReaderRead("Err.TvqNotSupportedRate")
                End Select
                ' The per-channel value is scaled by the channel count after any mixdown, so 48 at
                ' 44 kHz stereo becomes 96.
                ConvParam.EncPara1 *= ConvParam.EncFormat.Channels
                ConvParam.EncPara3 = IniManager.ReadInteger("DATA", "TwinVQ_N_CAN", 32)

            Case AudioFormatType.OggVorbis
                Dim OggInfo As New encode_info
                OggInfo.OutputFile = ConvParam.OutPath
                ' AOptionToArray turns e.g. "ABR:64-128-192" into "ABR,64,128,192". ABR takes the
                ' minimum, nominal and maximum in that order, each multiplied by 1000. The quality
                ' mode divides its value by 10, so 5 becomes 0.5.
                Dim strArrOpt() As String = Split(AOptionToArray("OggVorbis", Qty), ",")
                Select Case strArrOpt(0)
                    Case "CBR"
                        OggInfo.ManagementMode = 2
                        OggInfo.NomBitrate = CInt(strArrOpt(1)) * 1000
                        OggInfo.MinBitrate = -1
                        OggInfo.MaxBitrate = -1
                    Case "ABR"
                        OggInfo.ManagementMode = 1
                        OggInfo.MinBitrate = CInt(strArrOpt(1)) * 1000
                        OggInfo.NomBitrate = CInt(strArrOpt(2)) * 1000
                        OggInfo.MaxBitrate = CInt(strArrOpt(3)) * 1000
                    Case LangReaderRead("AudioFormatSetting.OggQuality")
                        OggInfo.ManagementMode = 0
                        OggInfo.Quality = CSng(strArrOpt(1)) / 10
                End Select
                Dim WaveInfo As New in_wave_info()
                WaveInfo.BitPerSample = ConvParam.EncFormat.BitDepth
                WaveInfo.Channels = ConvParam.EncFormat.Channels
                WaveInfo.SamplesPerSec = ConvParam.EncFormat.SamplingRate
                ' The array has three slots; only the first two are filled here.
                Dim OggParams As Array = Array.CreateInstance(GetType(System.Object), 3)
                OggParams.SetValue(OggInfo, 0)
                OggParams.SetValue(WaveInfo, 1)
                ConvParam.EncParaObj = OggParams

            Case AudioFormatType.Wave
                ' Only "8bit" lowers the depth; anything else keeps the 16 set in AudioConvert.
                Select Case Qty
                    Case "16bit"
                        ConvParam.EncFormat.BitDepth = 16
                    Case "8bit"
                        ConvParam.EncFormat.BitDepth = 8
                End Select

            Case AudioFormatType.MonkeysAudio
                ' Compared with the localized level names; a text matching none leaves EncPara1 at
                ' 0.
                Select Case Qty
                    Case LangReaderRead("AudioFormatSetting.ApeLevel:1")
                        ConvParam.EncPara1 = COMPRESSION_LEVEL_FAST
                    Case LangReaderRead("AudioFormatSetting.ApeLevel:2")
                        ConvParam.EncPara1 = COMPRESSION_LEVEL_NORMAL
                    Case LangReaderRead("AudioFormatSetting.ApeLevel:3")
                        ConvParam.EncPara1 = COMPRESSION_LEVEL_HIGH
                    Case LangReaderRead("AudioFormatSetting.ApeLevel:4")
                        ConvParam.EncPara1 = COMPRESSION_LEVEL_EXTRA_HIGH
                End Select

            Case AudioFormatType.WindowsMedia
                ' EncPara1 holds a mode index from 0 to 5, in the order of the branches below.
                ' EncPara2 holds the first value after the colon, and EncPara3 the second, which
                ' only the WMA2VBR mode uses. Modes that set EncPassCount to 2 make AudioConvert
                ' run the pre-encode pass.
                Dim strOpt() As String = Split(AOptionToArray("WindowsMediaAudio V9", Qty), ",")

                Dim TypeName As String = strOpt(0)
                If TypeName = "CBR" Then
                    ConvParam.EncPara1 = 0
                    ConvParam.EncPara2 = strOpt(1)
                    ConvParam.EncPara3 = 0
                    ConvParam.EncPassCount = 1
                ElseIf TypeName = "2-Pass CBR" Then
                    ConvParam.EncPara1 = 1
                    ConvParam.EncPara2 = strOpt(1)
                    ConvParam.EncPara3 = 0
                    ConvParam.EncPassCount = 2
                ElseIf TypeName = LangReaderRead("AudioFormatSetting.WMA1VBR") Then
                    ConvParam.EncPara1 = 2
                    ConvParam.EncPara2 = strOpt(1)
                    ConvParam.EncPara3 = 0
                    ConvParam.EncPassCount = 1
                ElseIf TypeName = "VBR" Then
                    ConvParam.EncPara1 = 3
                    ConvParam.EncPara2 = strOpt(1)
                    ConvParam.EncPara3 = 0
                    ConvParam.EncPassCount = 2
                ElseIf TypeName = LangReaderRead("AudioFormatSetting.WMA2VBR") Then
                    ConvParam.EncPara1 = 4
                    ConvParam.EncPara2 = strOpt(1)
                    ConvParam.EncPara3 = strOpt(2)
                    ConvParam.EncPassCount = 2
                ElseIf TypeName = LangReaderRead("AudioFormatSetting.WMALL") Then
                    ConvParam.EncPara1 = 5
                    ConvParam.EncPara2 = 0
                    ConvParam.EncPara3 = 0
                    ConvParam.EncPassCount = 1
                End If

            Case AudioFormatType.MpegAudio
                Dim LameStruct As New LAME_CONFIG
                Dim strOpt() As String = Split(AOptionToArray("Mp3 (LAME)", Qty), ",")
                ' Flags, emphasis, psychoacoustic model and quality come from the ini file with
                ' the defaults shown; the sample rate comes from EncFormat.
                LameStruct.bCopyright = IniManager.ReadBoolean("DATA", "LameCopyright", False)
                LameStruct.bCRC = IniManager.ReadBoolean("DATA", "LameCRC", False)
                LameStruct.bNoRes = IniManager.ReadBoolean("DATA", "LameNoRes", True)
                LameStruct.bOriginal = IniManager.ReadBoolean("DATA", "LameOriginal", False)
                LameStruct.bPrivate = IniManager.ReadBoolean("DATA", "LamePrivate", False)
                LameStruct.bStrictIso = IniManager.ReadBoolean("DATA", "LameISO", False)
                LameStruct.dwEmphasis = IniManager.ReadInteger("DATA", "LameEmphasis", 0)
                LameStruct.dwPsyModel = IniManager.ReadInteger("DATA", "LamePsyModel", 0)
                ' Non-stereo output forces BE_MP3_MODE_MONO; stereo takes the ini choice, which
                ' defaults to BE_MP3_MODE_JSTEREO.
                If ConvParam.EncFormat.Channels = 2 Then
                    LameStruct.nMode = IniManager.ReadInteger("DATA", "LameStereo", BE_MP3_MODE_JSTEREO)
                Else
                    LameStruct.nMode = BE_MP3_MODE_MONO
                End If
                LameStruct.nQuality = IniManager.ReadInteger("DATA", "LameQuality", 2)
                LameStruct.nVBRQuality = IniManager.ReadInteger("DATA", "LameVBRQuality", 4)
                LameStruct.dwSampleRate = ConvParam.EncFormat.SamplingRate
                ' Option strings are "CBR,<bitrate>", "VBR,<bitrate>,<max>" and
                ' "ABR,<bitrate>,<abr>,<max>", and their text values are converted implicitly. The
                ' ABR value is multiplied by 1024, so 160 gives 163840 in dwVbrAbr_bps.
                Select Case strOpt(0)
                    Case "CBR"
                        LameStruct.bEnableVBR = False
                        LameStruct.bWriteVBRHeader = False
                        LameStruct.dwBitrate = strOpt(1)
                    Case "VBR"
                        LameStruct.bEnableVBR = True
                        LameStruct.bWriteVBRHeader = True
                        LameStruct.dwBitrate = strOpt(1)
                        LameStruct.dwMaxBitrate = strOpt(2)
                        LameStruct.nVbrMethod = VBRMETHOD.VBR_METHOD_DEFAULT
                    Case "ABR"
                        LameStruct.bEnableVBR = True
                        LameStruct.bWriteVBRHeader = True
                        LameStruct.dwBitrate = strOpt(1)
                        LameStruct.dwMaxBitrate = strOpt(3)
                        LameStruct.dwVbrAbr_bps = strOpt(2) * 1024
                        LameStruct.nVbrMethod = VBRMETHOD.VBR_METHOD_ABR
                End Select
                ConvParam.EncParaObj = LameStruct
        End Select
    End Function

    ''' <summary>
    ''' Renders a MIDI file to WAV by playing it through the kzDxPlayer functions while an MCI
    ''' waveaudio device aliased capt records. The capture is then saved to strOutFile and its
    ''' header rewritten. Capture settings come from the ini file, and the same keys later build the
    ''' header, so the two agree. Returns "" on success, otherwise an error text that may include
    ''' the MCI error string.
    ''' </summary>
    Private Function RecordMidi(ByVal strInFile As String, ByRef strOutFile As String) As String
        Dim HPLAYER As IntPtr
        Dim returnValue As Integer
        Dim nLen As Integer
        Dim strMciErr As String = Space(128)
        Dim strErr As String = ""

        ChangeStatusMsg(LangReaderRead("Msg.RecordingMIDI"))
        Try
            ' The path is passed as a null-terminated UTF-16 byte array. A failed open or a
            ' non-positive length throws into the Catch below.
            returnValue = kzDxPlayer_FileOpen(HPLAYER, System.Text.Encoding.Unicode.GetBytes(strInFile & vbNullChar))
            If returnValue <> 0 Then Throw New Exception
            nLen = kzDxPlayer_GetLength(HPLAYER)
            If nLen <= 0 Then Throw New Exception
            ' Each MCI step is checked in order, and the first failure goes to ErrorHandling with
            ' its own text. returnValue keeps the failing code for mciGetErrorString.
            returnValue = mciSendString("open new type waveaudio alias capt", "", 0, 0)
            If returnValue <> 0 Then
                strErr = LangReaderRead("Err.Midi.FailedCapture")
                GoTo ErrorHandling
            End If
            returnValue = mciSendString("set capt samplespersec " & IniManager.ReadString("DATA", "MidiSamplingRate", "44100"), "", 0, 0)
            If returnValue <> 0 Then
                strErr = LangReaderRead("Err.Midi.NotSupportedRate")
                GoTo ErrorHandling
            End If
            returnValue = mciSendString("set capt bitspersample " & IniManager.ReadString("DATA", "MidiBitDepth", "16"), "", 0, 0)
            If returnValue <> 0 Then
                strErr = LangReaderRead("Err.Midi.NotSupportedBitDepth")
                GoTo ErrorHandling
            End If
            returnValue = mciSendString("set capt channels " & IniManager.ReadInteger("DATA", "MidiChannels", 2), "", 0, 0)
            If returnValue <> 0 Then
                strErr = LangReaderRead("Err.Midi.NotSupportedChannels")
                GoTo ErrorHandling
            End If
            returnValue = mciSendString("set capt format tag pcm", "", 0, 0)
            If returnValue <> 0 Then
                strErr = "Failed to Set Format Tag"
                GoTo ErrorHandling
            End If
            returnValue = mciSendString("set capt time format milliseconds", "", 0, 0)
            If returnValue <> 0 Then
                strErr = "Failed to Set Time Format"
                GoTo ErrorHandling
            End If
            returnValue = mciSendString("set capt alignment " & IniManager.ReadInteger("DATA", "MidiAlignment", 4), "", 0, 0)
            If returnValue <> 0 Then
                strErr = LangReaderRead("Err.Midi.NotSupportedAlign")
                GoTo ErrorHandling
            End If

            ' Recording starts before playback, and the loop below waits MidiStartWait
            ' milliseconds (default 500) before playback starts.
            returnValue = mciSendString("record capt", "", 0, 0)
            If returnValue <> 0 Then
                strErr = LangReaderRead("Err.Midi.FailedRecording")
                GoTo ErrorHandling
            End If
            Dim StartTime As DateTime = DateTime.Now
            Dim intStartWait As Long = IniManager.ReadInteger("DATA", "MidiStartWait", 500)
            Dim span As TimeSpan
            Do
                span = DateTime.Now.Subtract(StartTime)
                If span.TotalMilliseconds >= intStartWait Then Exit Do
                Wait(50)
                If blnEncodeStop = True Then GoTo ErrorHandling
                Application.DoEvents()
            Loop
            If kzDxPlayer_Play(HPLAYER) < 0 Then Throw New Exception
            StartTime = DateTime.Now
            ' nLen is added to a millisecond wait, so it is used as milliseconds. A length of
            ' 60000 with the default 500 end wait records for 60500 ms, and elapsed time is
            ' reported against that total as progress.
            Dim EndTime As Long = IniManager.ReadInteger("DATA", "MidiEndWait", 500) + nLen
            Dim ProcTime As Long
            Do
                span = DateTime.Now.Subtract(StartTime)
                ProcTime = span.TotalMilliseconds
                If ProcTime >= EndTime Then Exit Do
                ChangeProgressSub(ProcTime, EndTime)
                ' A stop request during either wait jumps to ErrorHandling, which reports
                ' StopByUser.
                If blnEncodeStop = True Then GoTo ErrorHandling
                Wait(100)
            Loop

            returnValue = mciSendString("stop capt", "", 0, 0)
            If returnValue <> 0 Then
                strErr = "Failed to stop capture"
                GoTo ErrorHandling
            End If
            ' The quotes let the output path contain spaces.
            returnValue = mciSendString("save capt """ & strOutFile & """", "", 0, 0)
            If returnValue <> 0 Then
                strErr = LangReaderRead("Err.Midi.FailedSaveFile")
                GoTo ErrorHandling
            End If
            kzDxPlayer_FileClose(HPLAYER)
            returnValue = mciSendString("close capt", "", 0, 0)
        Catch
            strErr = Err.Description
            GoTo ErrorHandling
        End Try
        ' Once the file is free, its first 44 bytes are rewritten from the ini settings; a failure
        ' there returns Err.WriteHeader.
        WaitToWhenFileIsFree(strOutFile)
        Try
            WritePcmWaveHeader(strOutFile, IniManager.ReadInteger("DATA", "MidiSamplingRate", 44100), IniManager.ReadInteger("DATA", "MidiChannels", 2), IniManager.ReadInteger("DATA", "MidiBitDepth", 16))
        Catch
            Return LangReaderRead("Err.WriteHeader")
        End Try
        Return ""
' Reads the MCI text for the last returnValue, or uses StopByUser if a stop was requested. It then
' stops and closes the device and the player, whatever state they are in. When the MCI text is
' under 2 characters, Err.Description is appended instead.
ErrorHandling:
        strMciErr = Space(256)
        mciGetErrorString(returnValue, strMciErr, 256)
        If blnEncodeStop = True Then strMciErr = LangReaderRead("Msg.StopByUser")
        blnEncodeStop = False
        returnValue = mciSendString("stop capt", "", 0, 0)
        kzDxPlayer_FileClose(HPLAYER)
        returnValue = mciSendString("close capt", "", 0, 0)
        If strMciErr.Trim.Length < 2 Then
            Return strErr & " " & Err.Description
        Else
            Return strErr & "(" & strMciErr.Trim & ")"
        End If
    End Function

    ''' <summary>
    ''' Extracts the audio of an AVI into OutFile on a worker thread running _RippingAVI, while this
    ''' thread polls the a2w functions and keeps the UI alive with DoEvents. Any runtime error jumps
    ''' to ReturnError, where the worker's result is mapped to a message.
    ''' </summary>
    Private Function RippingAVI(ByVal InFile As String, ByVal OutFile As String) As String
        On Error GoTo ReturnError
        Dim threadAvi As New Threading.Thread(AddressOf _RippingAVI)
        ' ThreadArg must be filled before Start, because the worker reads it as soon as it runs.
        ReDim ThreadArg(1)
        ThreadArg(0) = InFile
        ThreadArg(1) = OutFile
        threadAvi.Start()
        Dim maxValue As Integer
        Dim currentValue As Integer
        ChangeStatusMsg(LangReaderRead("Msg.RippingWave"))
        ' Waits until a2w_GetMaximPos reports a positive maximum; if the thread has already
        ' stopped, it goes straight to the result mapping.
        Do
            Application.DoEvents()
            maxValue = a2w_GetMaximPos
            If maxValue > 0 Then Exit Do
            If threadAvi.ThreadState = Threading.ThreadState.Stopped Then GoTo ReturnError
        Loop While True
        ' Reports progress every 100 ms until the worker thread ends.
        Do
            Application.DoEvents()
            currentValue = a2w_GetCurrentPos
            ChangeProgressSub(currentValue, maxValue)
            ' A stop request asks the ripper to stop and clears the flag; the worker then ends and
            ' its code is mapped below.
            If blnEncodeStop = True Then a2w_RippingStop() : blnEncodeStop = False
            If threadAvi.ThreadState = Threading.ThreadState.Stopped Then Exit Do
            PublicModule.Wait(100)
        Loop While True

ReturnError:
        ' The worker leaves its integer result in ThreadArg(0), and its text form selects a
        ' message: 4 → Err.Avi.WriteFile, and 0 → "" for success. Codes outside the list fall back
        ' to Err.Description.
        Dim ResultCode As String = CType(ThreadArg(0), String)
        Select Case ResultCode
            Case "0"
                Return ""
            Case "1"
                Return LangReaderRead("Err.Avi.Open")
            Case "2"
                Return LangReaderRead("Err.Avi.ReadStream")
            Case "3"
                Return LangReaderRead("Err.Avi.Decoder")
            Case "4"
                Return LangReaderRead("Err.Avi.WriteFile")
            Case "5"
                Return LangReaderRead("Err.WriteHeader")
            Case "6"
                Return LangReaderRead("Err.Avi.ReadStream")
            Case "7"
                Return LangReaderRead("Err.Avi.WriteFile")
            Case "8"
                Return LangReaderRead("Err.WriteHeader")
            Case "9"
                Return LangReaderRead("Msg.StopByUser")
            Case "-1"
                Return LangReaderRead("Err.Unknown")
        End Select
        Return Err.Description
    End Function
    ''' <summary>
    ''' Runs on the worker thread. It calls a2w_RipPcmWave, maps any exception to -1 and replaces
    ''' ThreadArg with a one-element array holding the result.
    ''' </summary>
    Private Sub _RippingAVI()
        Dim strFile As String = CType(ThreadArg(0), String)
        Dim outFile As String = CType(ThreadArg(1), String)
        Dim Result As Integer
        Try
            Result = a2w_RipPcmWave(strFile, outFile)
        Catch
            Result = -1
        End Try
        ReDim ThreadArg(0)
        ThreadArg(0) = Result
    End Sub

    ''' <summary>
    ''' Overwrites the first 44 bytes of an existing file with a canonical PCM RIFF/WAVE header
    ''' whose sizes come from the current file length, so the file must already hold those 44 bytes
    ''' ahead of the samples. BinaryWriter writes each ASCII Char as one byte, each Integer as 4
    ''' little-endian bytes and each Short as 2.
    ''' </summary>
    Private Sub WritePcmWaveHeader(ByVal FilePath As String, ByVal Samplingrate As Integer, ByVal Channels As Integer, ByVal BitDepth As Integer)
        Dim fs As IO.BinaryWriter
        Dim FileTotalByte As Integer
        fs = New BinaryWriter(New FileInfo(FilePath).Open(FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite))
        FileTotalByte = fs.BaseStream.Length
        fs.Seek(0, SeekOrigin.Begin)
        fs.Write("R"c)
        fs.Write("I"c)
        fs.Write("F"c)
        fs.Write("F"c)
        ' The RIFF size excludes the 8-byte "RIFF" and size prefix; the data size further down
        ' excludes the whole 44-byte header.
        fs.Write(FileTotalByte - 8)
        fs.Write("W"c)
        fs.Write("A"c)
        fs.Write("V"c)
        fs.Write("E"c)
        fs.Write("f"c)
        fs.Write("m"c)
        fs.Write("t"c)
        fs.Write(" "c)
        ' Chunk length 16 followed by format code 1 for PCM.
        fs.Write(16)
        fs.Write(CShort(1))
        fs.Write(CShort(Channels))
        fs.Write(Samplingrate)
        ' Byte rate and block alignment: 44100 Hz, 2 channels and 16 bits give 176400 bytes per
        ' second and 4-byte frames.
        fs.Write(Samplingrate * Channels * (BitDepth \ 8))
        fs.Write(CShort(Channels * (BitDepth \ 8)))
        fs.Write(CShort(BitDepth))
        fs.Write("d"c)
        fs.Write("a"c)
        fs.Write("t"c)
        fs.Write("a"c)
        fs.Write(FileTotalByte - 44)
        fs.Close()
        fs = Nothing
    End Sub

    ''' <summary>
    ''' Divides the incoming value by 1000 and reports it against 100, so 50000 shows as 50; errors
    ''' are ignored.
    ''' </summary>
    Private Sub ApeProgressCallBack(ByVal Percentage_Done As Integer)
        On Error Resume Next
        ChangeProgressSub(Percentage_Done \ 1000, 100)
    End Sub
    ''' <summary>
    ''' Returns the extension without the dot. Both MP3 types share "mp3", and a type not listed
    ''' returns Nothing.
    ''' </summary>
    Private Function FormattypeToExtension(ByVal FormatType As AudioFormatType) As String
        Select Case FormatType
            Case AudioFormatType.Avi
                Return "avi"
            Case AudioFormatType.Midi
                Return "mid"
            Case AudioFormatType.MonkeysAudio
                Return "ape"
            Case AudioFormatType.MpegAudio, AudioFormatType.MpegAudioGOGO
                Return "mp3"
            Case AudioFormatType.OggVorbis
                Return "ogg"
            Case AudioFormatType.TwinVQ
                Return "vqf"
            Case AudioFormatType.Wave
                Return "wav"
            Case AudioFormatType.WindowsMedia
                Return "wma"
            Case AudioFormatType.FLAC
                Return "flac"
        End Select
    End Function
    ''' <summary>
    ''' Chooses the output file name from FilePath plus the format's extension. If that file exists,
    ''' the ini WriteMode (default 1) decides. Mode 0 reuses the name, deleting the file first
    ''' unless it is the input. Mode 1 tries " (1)", " (2)" and so on until a name is free and
    ''' returns its full path. Mode 2 returns "", which AudioConvert reports as Err.ExistFile. Any
    ''' other mode falls through to the plain name.
    ''' </summary>
    Private Function GetOutputFilePath(ByVal FilePath As String) As String
        Dim Ext As String = FormattypeToExtension(ConvParam.OutputFormat)
        Dim fi As New IO.FileInfo(FilePath & "." & Ext)
        If fi.Exists = True Then
            Select Case IniManager.ReadInteger("DATA", "WriteMode", 1)
                Case 0
                    '上書き
                    If FilePath & "." & Ext <> ConvParam.InPath Then FileDelete(FilePath & "." & Ext)
                    Console.WriteLine("Overwrite " & FilePath & "." & Ext)
                    Return FilePath & "." & Ext
                Case 1
                    Dim i As Integer = 0
newFileCheckAlter:
                    i += 1
                    fi = New IO.FileInfo(FilePath & " (" & i & ")." & Ext)
                    If fi.Exists = True Then
                        GoTo newFileCheckAlter
                    Else
                        Return fi.FullName
                    End If
                Case 2
                    '処理を中止
                    Return ""
            End Select
        End If
        Return FilePath & "." & Ext
    End Function
    ''' <summary>
    ''' The whole-number percentage is computed with floating division, so value 50 of max 200 gives
    ''' 25. The event fires only when the percentage differs from the last one raised. A maximum of
    ''' 0 is skipped so there is no division by zero, and exceptions are ignored.
    ''' </summary>
    Private Sub ChangeProgressSub(ByVal value As Integer, ByVal max As Integer)
        If max = 0 Then Exit Sub
        Try
            If iPercent <> CInt(value / max * 100) Then
                iPercent = (value / max * 100)
                RaiseEvent ChangeProgress(value, max)
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Stores the message in ConvertingStatus before raising ChangeStatus.
    ''' </summary>
    Private Sub ChangeStatusMsg(ByVal msg As String)
        ConvertingStatus = msg
        RaiseEvent ChangeStatus(msg)
    End Sub

    ''' <summary>
    ''' Reformats a "MODE:values" option string into comma-separated fields for the given format
    ''' name, splitting the values on "-". For example, "CBR:192" → "CBR,192", "VBR:128-320" →
    ''' "VBR,128,320" and "ABR:128-160-320" → "ABR,128,160,320". A mode that matches no branch
    ''' leaves ReturnArr unset.
    ''' </summary>
    Public Function AOptionToArray(ByVal FormatType As String, ByVal sOpt As String) As String

        Dim strOpt() As String
        Dim ReturnArr() As String
        Select Case FormatType
            Case "Mp3 (LAME)"
                Dim sel As String
                sel = Mid(sOpt, 1, InStr(sOpt, ":") - 1)
                If sel = "ABR" Then
                    ReDim ReturnArr(3)
                    ReturnArr(0) = "ABR"
                    strOpt = Split(Mid(sOpt, InStr(sOpt, ":") + 1), "-")
                    ReturnArr(1) = strOpt(0)
                    ReturnArr(2) = strOpt(1)
                    ReturnArr(3) = strOpt(2)
                ElseIf sel = "CBR" Then
                    ReDim ReturnArr(1)
                    ReturnArr(0) = Mid(sOpt, 1, InStr(sOpt, ":") - 1)
                    ReturnArr(1) = Mid(sOpt, InStr(sOpt, ":") + 1)
                ElseIf sel = "VBR" Then
                    strOpt = Split(Mid(sOpt, InStr(sOpt, ":") + 1), "-")
                    ReDim ReturnArr(2)
                    ReturnArr(0) = Mid(sOpt, 1, InStr(sOpt, ":") - 1)
                    ReturnArr(1) = strOpt(0)
                    ReturnArr(2) = strOpt(1)
                End If

            Case "OggVorbis"
                Dim sel As String
                sel = Mid(sOpt, 1, InStr(sOpt, ":") - 1)
                If sel = LangReaderRead("AudioFormatSetting.OggQuality") Then
                    ReDim ReturnArr(1)
                    ReturnArr(0) = LangReaderRead("AudioFormatSetting.OggQuality")
                    ' The quality value is converted to Single and back, which rewrites its text
                    ' in the current culture.
                    ReturnArr(1) = CStr(CSng(Mid(sOpt, InStr(sOpt, ":") + 1)))
                ElseIf sel = "ABR" Then
                    ReDim ReturnArr(3)
                    ReturnArr(0) = "ABR"
                    strOpt = Split(Mid(sOpt, InStr(sOpt, ":") + 1), "-")
                    ReturnArr(1) = strOpt(0)
                    ReturnArr(2) = strOpt(1)
                    ReturnArr(3) = strOpt(2)
                ElseIf sel = "CBR" Then
                    ReDim ReturnArr(1)
                    ReturnArr(0) = "CBR"
                    ReturnArr(1) = Mid(sOpt, InStr(sOpt, ":") + 1)
                End If
            Case "WindowsMediaAudio V9"
                ' The WMA lossless name is the whole option, with no colon, so it is returned
                ' alone. WMA2VBR takes two dash-separated values, and every other mode takes one.
                If sOpt = LangReaderRead("AudioFormatSetting.WMALL") Then
                    ReDim ReturnArr(0)
                    ReturnArr(0) = LangReaderRead("AudioFormatSetting.WMALL")
                Else
                    Dim sel As String
                    sel = Mid(sOpt, 1, InStr(sOpt, ":") - 1)
                    If sel = LangReaderRead("AudioFormatSetting.WMA2VBR") Then
                        ReDim ReturnArr(2)
                        ReturnArr(0) = Mid(sOpt, 1, InStr(sOpt, ":") - 1)
                        strOpt = Split(Mid(sOpt, InStr(sOpt, ":") + 1), "-")
                        ReturnArr(1) = strOpt(0)
                        ReturnArr(2) = strOpt(1)
                    Else
                        ReDim ReturnArr(1)
                        ReturnArr(0) = Mid(sOpt, 1, InStr(sOpt, ":") - 1)
                        ReturnArr(1) = Mid(sOpt, InStr(sOpt, ":") + 1)
                    End If
                End If
        End Select
        Return Join(ReturnArr, ",")

    End Function
End Class
