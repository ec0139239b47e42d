' Plays an audio file by pairing a block decoder with a waveOut output whose callback pulls each
' decoded block. The constructor picks the decoder from the file extension and rounds the
' requested buffer length to a power-of-two size. It then initialises the decoder and opens the
' output with the format the decoder reported, so the format fields hold real values only after
' construction. Playback commands go straight to the output, while Seek moves both the output and
' the decoder and records an offset that GetPosition adds back. Close releases both objects.
Imports kzDecoderCore

Public Class PlayerCore
    Public Event EndOfPlay(ByVal sender As Object)

    ''' <summary>
    ''' Declared WithEvents so that waveOut_WaveCallback receives the output's buffer requests once
    ''' the constructor assigns this field.
    ''' </summary>
    Private WithEvents m_waveOut As waveOut
    Private m_Decoder As AudioBlockDecoder
    Private m_MaximPos As Integer

    Private m_CurrentPos As Integer
    ''' <summary>
    ''' Millisecond offset of the last seek, added to the output's own position in GetPosition;
    ''' StopPlaying sets it back to zero.
    ''' </summary>
    Private m_PaddingPos As Integer
    ''' <summary>
    ''' Block size handed to the decoder on every callback, fixed during construction.
    ''' </summary>
    Private m_ConstBufferSize As Integer = 0

    ''' <summary>
    ''' These three are filled by the decoder's Init, then used both to open the output and to build
    ''' AudioFormat.
    ''' </summary>
    Private m_Resolution As Integer
    Private m_SamplesPerSec As Integer
    Private m_Channels As Integer

    Public AudioFormatName As String

    '=====================================================
    'Declare Parameters
    '=====================================================
    Private m_Decoding As Boolean = False

    Public Sub SetBufferSetting(ByVal Count As Integer, ByVal LengthMS As Integer)
        ' Does nothing until the output exists; the length is turned from milliseconds to seconds,
        ' so 250 becomes 0.25.
        If m_waveOut Is Nothing Then Exit Sub
        m_waveOut.BUFFER_SECONDS = LengthMS / 1000.0
        m_waveOut.NUM_BUFFERS = Count
    End Sub
    Public ReadOnly Property AudioFormat() As ConverterModule.AudioFormat
        Get
            ' Builds the result from the fields the decoder filled during construction, assigning
            ' through the property's implicit return value.
            AudioFormat.BitDepth = CShort(m_Resolution)
            AudioFormat.Channels = CShort(m_Channels)
            AudioFormat.SamplingRate = m_SamplesPerSec
        End Get
    End Property

    Public Sub New(ByVal AudioPath As String, ByVal BufferCount As Integer, ByVal BufferLengthMS As Integer)
        MyBase.New()

        Dim FormatType As ConverterModule.AudioFormatType = FilepathToAudioformat(AudioPath)
        '----000----バックグラウンドスレッドのデコードの準備を行う。[初期化]
        Console.WriteLine("> NEW")
        m_Decoder = New AudioBlockDecoder
        'サウンドエンジンのLangReaderにダミー関数を接続する
        m_Decoder.LangReaderRead = AddressOf LangReaderDummyFunction
        AudioFormatName = AudioformatToFormatName(FormatType)

        '----001----波形出力スレッドの優先度を設定
        ' 優先度設定によるパフォーマンス低下があります。
        System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Highest

        '----002----waveOutのバッファサイズを計算(256*2^n)
        Dim DefaultBufferSize As Integer = CInt(352800.0F * (BufferLengthMS / 1000.0F))
        ' Rounds down to the largest power of two not above the size: for 100 ms the size is
        ' 35280, which first falls below 2^16 = 65536, so 2^15 = 32768 is kept. Only exponents 2
        ' to 17 are checked, so a size of 131072 or more leaves the loop unrounded.
        Dim PowerNum As Integer = 2
        While True
            If DefaultBufferSize < (2 ^ PowerNum) Then
                DefaultBufferSize = CInt(2 ^ (PowerNum - 1))
                Exit While
            End If
            PowerNum += 1
            If PowerNum > 17 Then
                Exit While
            End If
        End While
        PowerNum = 0
        m_ConstBufferSize = DefaultBufferSize

        '----003----バックグラウンドデコード突入に必要な情報を取得
        Console.WriteLine("BUFFER:" & DefaultBufferSize)
        ' A non-empty string from Init means failure; on success the buffer size is read again
        ' below and kept when it is positive.
        If m_Decoder.Init(FormatType, AudioPath, m_SamplesPerSec, m_Channels, m_Resolution, DefaultBufferSize, PowerNum, m_MaximPos) <> "" Then
            Throw New Exception("デコーダの初期化に失敗しました")
        End If
        If DefaultBufferSize > 0 Then
            m_ConstBufferSize = DefaultBufferSize
        End If

        '----004----waveOutを開く
        m_waveOut = New waveOut
        m_waveOut.BUFFER_SECONDS = BufferLengthMS / 1000.0
        m_waveOut.NUM_BUFFERS = BufferCount
        ' Both a non-zero result from Open and any exception it raises reach the Catch, which
        ' closes the decoder and rethrows.
        Try
            If (m_waveOut.Open(m_SamplesPerSec, CShort(m_Resolution), CShort(m_Channels)) <> 0) Then
                Throw New Exception("waveOutを開けませんでした")
            End If
        Catch
            ' The decoder is closed, so the file is not left open when the output cannot open.
            m_Decoder.Close()
            Throw
        End Try
    End Sub


    '=======================
    '▼再生-停止-一時停止-再生再開
    '=======================
    Public Sub Play()
        Console.WriteLine("> PLAY")
        m_waveOut.Play()
    End Sub

    Public Sub StopPlaying()
        Console.WriteLine("> STOP")
        m_waveOut.StopPlaying()
        m_PaddingPos = 0
    End Sub

    Public Sub Pause()
        Console.WriteLine("> PAUSE")
        m_waveOut.Pause()
    End Sub

    Public Sub ResumePlaying()
        Console.WriteLine("> RESUME")
        m_waveOut.ResumePlaying()
    End Sub

    Public ReadOnly Property TimeLength() As Integer
        Get
            Return m_Decoder.GetTimeLength()
        End Get
    End Property


    Public Sub Seek(ByVal NewMiliSecPos As Integer)
        Console.WriteLine("> SEEK " & NewMiliSecPos)

        ' The output is reset before the decoder is moved, and the new position then becomes the
        ' offset that GetPosition adds to the output's count.
        m_waveOut.Reset()
        m_Decoder.Seek(NewMiliSecPos)
        m_PaddingPos = NewMiliSecPos
    End Sub

    Public Function GetPosition() As Integer
        ' Example: after Seek(60000) and an output position of 1500, this returns 61500.
        Return m_waveOut.GetWaveOutPosition() + m_PaddingPos
    End Function

    Private Function LangReaderDummyFunction(ByVal ID As String) As String
        ' Bound to the decoder in the constructor; it answers every lookup with the same text,
        ' whatever ID is asked for.
        Return "Error"
    End Function

    Private Sub waveOut_WaveCallback(ByRef Buffer() As Short, ByVal bytSize As Integer) Handles m_waveOut.WaveCallback
        Try
            ' bytSize is a by-value copy replaced with the fixed block size, while Buffer is by
            ' reference so the decoded block reaches the caller. A non-zero decode result or an
            ' empty block is returned as Nothing, and exceptions are only written to the console,
            ' leaving Buffer as it was at that point.
            bytSize = m_ConstBufferSize

            If m_Decoder.DecodeBlock(Buffer, bytSize, m_CurrentPos) <> 0 Then
                Buffer = Nothing
                Exit Sub
            End If
            'バッファが作成されている(Not Nothing)にも関わらずSamplesが0
            '※Windows再生中の再生終了(Close)やファイル破壊によりデコーダが異常を起こした場合
            If Buffer Is Nothing Then
                Console.WriteLine("DecodeUnknown Error")
            ElseIf Buffer.Length = 0 Then
                Buffer = Nothing
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try


    End Sub

    Public ReadOnly Property EndOfMedia() As Boolean
        Get
            Return m_waveOut.EndOfMedia
        End Get
    End Property

    '======================================================================
    'プレイヤーのクリア
    '======================================================================
    Public Sub Close()
        ' The Nothing check makes a second Close do nothing; the output is closed before the
        ' decoder that feeds it.
        If m_waveOut Is Nothing Then Exit Sub
        m_waveOut.Close()
        m_Decoder.Close()
        m_waveOut = Nothing
        m_Decoder = Nothing
    End Sub

End Class
