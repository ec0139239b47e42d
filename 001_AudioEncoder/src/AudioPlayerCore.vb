' Plays an audio file in one of two ways: MIDI and AVI paths go to a separate player reached
' through ConverterModule, and every other format is decoded block by block and streamed as PCM to
' the Windows waveOut device. On the decoder path, Play builds the format, sizes buffers to a
' tenth of a second, opens the device with a callback, prepares NUM_BUFFERS headers and primes
' them by calling the callback itself. Each buffer the device finishes comes back to the callback,
' which decodes into the spooler and writes the next chunk. StopPlay and the Position setter share
' m_Playing and p_BufferFilling with the callback so refilling stops before buffers are released.
' Playing polls the device to notice the end and raise PlayedToLast, while Position counts elapsed
' time by the wall clock.
Imports System.Runtime.InteropServices

Public Class AudioPlayerCore
    Private Structure WAVEINCAPS
        Dim wMid As Short
        Dim wPid As Short
        Dim vDriverVersion As Integer
        Dim szPname As String
        Dim dwFormats As Integer
        Dim wChannels As Short
    End Structure
    Private Structure MMIOINFO
        Dim dwFlags As Integer
        Dim fccIOProc As Integer
        Dim pIOProc As Integer
        Dim wErrorRet As Integer
        Dim htask As Integer
        Dim cchBuffer As Integer
        Dim pchBuffer As String
        Dim pchNext As String
        Dim pchEndRead As String
        Dim pchEndWrite As String
        Dim lBufOffset As Integer
        Dim lDiskOffset As Integer
        Dim adwInfo1 As Integer
        Dim adwInfo2 As Integer
        Dim adwInfo3 As Integer
        Dim adwInfo4 As Integer
        Dim dwReserved1 As Integer
        Dim dwReserved2 As Integer
        Dim hmmio As Integer
    End Structure
    Private Structure MMCKINFO
        Dim ckid As Integer
        Dim ckSize As Integer
        Dim fccType As Integer
        Dim dwDataOffset As Integer
        Dim dwFlags As Integer
    End Structure
    ''' <summary>
    ''' Laid out in the order of the Win32 WAVEFORMATEX that waveOutOpen reads; CreateWaveHeader
    ''' fills every field before the device is opened.
    ''' </summary>
    Private Structure WAVEFORMAT
        Dim wFormatTag As Short
        Dim nChannels As Short
        Dim nSamplesPerSec As Integer
        Dim nAvgBytesPerSec As Integer
        Dim nBlockAlign As Short
        Dim wBitsPerSample As Short
        Dim cbSize As Short
    End Structure
    ''' <summary>
    ''' lpData is a Long, so it holds a 64-bit address; the other pointer-sized fields are
    ''' declared as Integer, a layout that stubs/winmm.c takes as it is.
    ''' </summary>
    Private Structure WAVEHDR
        Dim lpData As Long
        Dim dwBufferLength As Integer
        Dim dwBytesRecorded As Integer
        Dim dwUser As Integer
        Dim dwFlags As Integer
        Dim dwLoops As Integer
        Dim lpNext As Integer
        Dim Reserved As Integer
    End Structure
    ''' <summary>
    ''' Playing sets wType to TIME_BYTES, so waveOutGetPosition returns in u the bytes played since
    ''' the device was opened or last reset.
    ''' </summary>
    Private Structure MMTIME
        Dim wType As Integer
        Dim u As Integer
        Dim x As Integer
    End Structure
    Private Declare Function waveOutGetPosition Lib "winmm.dll" (ByVal hWaveOut As IntPtr, ByRef lpInfo As MMTIME, ByVal uSize As Integer) As Integer

    ''' <summary>
    ''' With CALLBACK_FUNCTION winmm calls the delegate for the device's messages; Play keeps it in
    ''' m_Callback so it stays referenced, and is not collected, while the device is open.
    ''' </summary>
    Private Declare Function waveOutOpen Lib "winmm.dll" (ByRef hWaveOut As IntPtr, _
       ByVal uDeviceID As Integer, ByRef format As WAVEFORMAT, _
       ByVal dwCallback As WaveDelegate, ByRef fPlaying As Integer, _
       ByVal dwFlags As Integer) As Integer
    Private Declare Function waveOutPrepareHeader Lib "winmm.dll" (ByVal hWaveIn As IntPtr, _
       ByRef lpWaveInHdr As WAVEHDR, ByVal uSize As Integer) As Integer
    Private Declare Function waveOutPrepareHeaderPtr Lib "winmm.dll" _
       (ByVal hWaveIn As IntPtr, ByVal lpWaveInHdr As Integer, ByVal uSize As Integer) As Integer
    Private Declare Function waveOutReset Lib "winmm.dll" (ByVal hWaveIn As IntPtr) As Integer
    Private Declare Function waveOutUnprepareHeader Lib "winmm.dll" (ByVal hWaveIn As IntPtr, _
       ByRef lpWaveInHdr As WAVEHDR, ByVal uSize As Integer) As Integer

    Private Declare Function waveOutClose Lib "winmm.dll" (ByVal hWaveIn As IntPtr) As Integer
    Private Declare Function waveOutWrite Lib "winmm.dll" (ByVal hWaveOut As IntPtr, _
       ByRef lpWaveOutHdr As WAVEHDR, ByVal uSize As Integer) As Integer
    Private Declare Function waveOutPause Lib "winmm.dll" (ByVal hWaveOut As IntPtr) As Integer
    Private Declare Function waveOutRestart Lib "winmm.dll" (ByVal hWaveOut As IntPtr) As Integer
    Private Declare Function waveOutSetVolume Lib "winmm.dll" (ByVal uDeviceID As IntPtr, ByVal dwVolume As UInteger) As Int32

    Private Declare Function waveOutGetVolume Lib "winmm.dll" (ByVal uDeviceID As IntPtr, ByRef lpdwVolume As Integer) As Int32
    Private Delegate Sub WaveDelegate(ByVal hwo As Integer, ByVal uMsg As Integer, ByVal dwInstance As Integer, ByRef wavhdr As WAVEHDR, ByVal dwParam2 As Integer)

    ''' <summary>
    ''' FileOpen sets the path and type, the caller supplies the AudioFormat the device is opened
    ''' with, Play sets BlockSize and TimeLength, the callback sets DecoderEOF, and Position keeps
    ''' TimePosition in milliseconds, capped at TimeLength.
    ''' </summary>
    Public Structure AudioPlayerParameter
        Public AudioFilePath As String
        Public AudioFormat As ConverterModule.AudioFormat
        Public AudioFormatType As ConverterModule.AudioFormatType
        Public BlockSize As Integer
        Public TimeLength As Integer
        Public TimePosition As Integer
        Public Para1 As Integer
        Public DecoderEOF As Boolean
    End Structure
    ''' <summary>
    ''' Six buffers of 0.1 s each keep up to about 0.6 s of audio queued on the device.
    ''' </summary>
    Private Const NUM_BUFFERS As Integer = 6
    Private Const BUFFER_SECONDS As Single = 0.1
    Private Const CALLBACK_WINDOW As Integer = &H10000
    Private Const CALLBACK_FUNCTION As Integer = &H30000

    Private Const MMIO_READ As Integer = 0
    Private Const MMIO_FINDCHUNK As Integer = &H10
    Private Const MMIO_FINDRIFF As Integer = &H20
    Private Const MM_WOM_OPEN As Integer = &H3BB
    Private Const MM_WOM_CLOSE As Integer = &H3BC
    Private Const MM_WOM_DONE As Integer = &H3BD
    Private Const MMSYSERR_NOERROR As Integer = 0

    Private Const SEEK_CUR As Integer = 1
    Private Const SEEK_END As Integer = 2
    Private Const SEEK_SET As Integer = 0

    Private Const TIME_BYTES As Integer = &H4
    Private Const TIME_MS As Integer = &H1

    Private Enum PlayerType
        AudioDecoder = 0
        DirectXPlayer = 1
    End Enum

    Private Const WHDR_DONE As Integer = 1 ' Done bit
    ''' <summary>
    ''' Playing tests this bit on every hdr entry to learn whether any buffer is still queued.
    ''' </summary>
    Private Const WHDR_INQUEUE As Integer = &H10 ' Queued bit

    Public Enum PlayerStatus
        Playing
        Paused
        Stopped
    End Enum
    Private m_Tel As Integer
    Private m_Filename As String
    Private m_Initialized As Boolean = False
    Private m_MmioIn As IntPtr = IntPtr.Zero
    Private m_DataOffset As Integer = 0
    Private m_AudioLength As Integer = 0
    Private m_BufferSize As Integer = 0
    ''' <summary>
    ''' pmem(i) is the unmanaged sample memory that hdr(i).lpData points at; both arrays are indexed
    ''' together.
    ''' </summary>
    Private pmem(NUM_BUFFERS - 1) As IntPtr
    Private hdr(NUM_BUFFERS - 1) As WAVEHDR
    Private m_Format As WAVEFORMAT
    Private m_WaveOut As IntPtr = IntPtr.Zero
    Private m_Playing As Boolean = False
    Private m_StartPos As Integer = 0
    Private m_DataRemaining As Integer = 0
    Private m_FormatBuffer(49) As Byte
    Private m_Callback As WaveDelegate
    Private m_Paused As Boolean
    ''' <summary>
    ''' Pins hdr from AllocBuffer to FreeBuffer so the header array does not move while the device
    ''' holds it.
    ''' </summary>
    Private hHdr As System.Runtime.InteropServices.GCHandle
    Public PlayerParam As AudioPlayerParameter
    Private PcmReader As WaveReadWriter = Nothing
    Private pPointer As IntPtr
    Private EndFlag As Boolean = False
    Private BufSpool As BufferSpooler = Nothing
    ''' <summary>
    ''' True only between a completed AllocBuffer and FreeBuffer; it keeps either from running twice
    ''' and gates Close and the Position getter.
    ''' </summary>
    Private m_OpenWaveout As Boolean = False
    ''' <summary>
    ''' Byte count from the previous Playing poll, compared with the next to see whether playback
    ''' has moved.
    ''' </summary>
    Private LastWaveoutPos As Integer = 0
    ''' <summary>
    ''' Wall-clock point from which the Position getter adds elapsed milliseconds.
    ''' </summary>
    Private m_LastTime As DateTime
    Private p_Handle As IntPtr = IntPtr.Zero
    Private m_PlayerType As PlayerType
    ''' <summary>
    ''' Set while the callback or AllocBuffer is working on the buffers; StopPlay and the Position
    ''' setter spin on it before resetting the device.
    ''' </summary>
    Private p_BufferFilling As Boolean = False

    ''' <summary>
    ''' Raised only by the Playing getter, so the end of play is noticed only when something reads
    ''' Playing, such as GetStatus or PlayerPlay.
    ''' </summary>
    Public Event PlayedToLast()
    Private Decoder As kzDecoderCore.AudioBlockDecoder
    ''' <summary>
    ''' Stops whatever is open, records the path and chooses the player from the file type; nothing
    ''' is decoded or opened until Play.
    ''' </summary>
    Public Function FileOpen(ByVal Path As String) As String
        Close()
        PlayerParam.AudioFormatType = ConverterModule.FilepathToAudioformat(Path)
        PlayerParam.AudioFilePath = Path
        m_Filename = Path
        ' Play calls BufSpool.Create before building its own spooler, so one must exist from here
        ' on.
        BufSpool = New BufferSpooler
        If PlayerParam.AudioFormatType = ConverterModule.AudioFormatType.Midi _
        Or PlayerParam.AudioFormatType = ConverterModule.AudioFormatType.Avi Then
            m_PlayerType = PlayerType.DirectXPlayer
        Else
            m_PlayerType = PlayerType.AudioDecoder
        End If

    End Function
    ''' <summary>
    ''' Starts from stopped, resumes from pause, or restarts from the beginning when already
    ''' playing; reading Playing polls the device and may raise PlayedToLast.
    ''' </summary>
    Public Function PlayerPlay() As String
        If Playing = False Or m_Paused = True Then
            If m_Paused = False Then
                Return Play()
            Else
                Paused = False
            End If
        ElseIf Playing = True And m_Paused = False Then
            StopPlay()
            Play()
        End If

    End Function
    Public Function PlayerStop() As String
        If Playing = True Or m_Paused Then
            StopPlay()
        End If

    End Function
    Public Sub PlayerPause()
        If Playing = True Or Paused = True Then
            If m_Paused = False Then
                Paused = True
            Else
                Paused = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Errors are swallowed so FileOpen can always call it; the decoder path stops only when
    ''' buffers are allocated.
    ''' </summary>
    Public Sub Close()
        Try
            If m_PlayerType = PlayerType.DirectXPlayer Then
                StopPlay()
            End If
            If m_OpenWaveout Then
                System.Console.WriteLine("Call Close")
                StopPlay()
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Playing is read first because its getter can change m_Paused, which the Paused check then
    ''' sees.
    ''' </summary>
    Public Function GetStatus() As PlayerStatus
        Dim isPlaying As Boolean = Me.Playing
        If Paused Then
            Return PlayerStatus.Paused
        Else
            If isPlaying Then
                Return PlayerStatus.Playing
            Else
                Return PlayerStatus.Stopped
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns an empty string on success, an error message on failure, and Nothing if already
    ''' playing.
    ''' </summary>
    Protected Function Play() As String
        Dim dwResult As Integer
        Dim ErrorMessage As String
        Try
            If m_Playing Then
                Return Nothing
            End If
            If m_PlayerType = PlayerType.DirectXPlayer Then
                ' The path is passed as UTF-16 bytes ending in a null character, and only a result
                ' of 0 goes on to play.
                If ConverterModule.kzDxPlayer_FileOpen(p_Handle, System.Text.Encoding.Unicode.GetBytes(PlayerParam.AudioFilePath & vbNullChar)) = 0 Then
                    PlayerParam.TimeLength = ConverterModule.kzDxPlayer_GetLength(p_Handle)
                    If PlayerParam.TimeLength > 0 Then
                        If ConverterModule.kzDxPlayer_Play(p_Handle) < 0 Then
                            Return "failed to play file"
                        End If
                        m_Playing = True
                        m_Paused = False
                        m_LastTime = DateTime.Now
                        Return ""
                    Else
                        Return "failed to get length"
                    End If

                Else
                    Return "cannot open file"

                End If

            Else
                ' A run that played to its end leaves its device and decoder open; they are
                ' released before the new ones are made.
                StopPlay()
                m_Callback = New WaveDelegate(AddressOf WaveCallBack)
                BufSpool.Create()
                Decoder = New kzDecoderCore.AudioBlockDecoder
                Decoder.LangReaderRead = AddressOf PublicModule.LangReaderRead
                Decoder.UsedByPlayer = True
                ' Each DecodeBlock call asks for 8192 samples.
                PlayerParam.BlockSize = 8192
                ErrorMessage = Decoder.Init(PlayerParam.AudioFormatType, PlayerParam.AudioFilePath, PlayerParam.AudioFormat.SamplingRate, PlayerParam.AudioFormat.Channels, PlayerParam.AudioFormat.BitDepth, PlayerParam.BlockSize, PlayerParam.Para1, 0)
                BufSpool = New BufferSpooler
                If ErrorMessage = "" Then
                    ' CreateWaveHeader must run first: CalcBufferSize reads nSamplesPerSec and
                    ' nBlockAlign from the format it fills.
                    CreateWaveHeader()
                    CalcBufferSize()
                    PlayerParam.TimeLength = Decoder.GetTimeLength
                    ' Device ID -1 lets the wave mapper choose an output device for this format.
                    dwResult = waveOutOpen(m_WaveOut, -1, m_Format, m_Callback, 0, CALLBACK_FUNCTION)
                    If dwResult = 0 Then
                        ' Order matters: buffers are prepared, m_Playing is set, then FillBuffer
                        ' primes them; with m_Playing false the callback would write nothing.
                        AllocBuffer()
                        m_Playing = True
                        m_Paused = False
                        FillBuffer()
                        m_LastTime = DateTime.Now
                        Return ""
                    Else
                        ' The decoder is closed here because StopPlay skips it while no device
                        ' handle exists.
                        Decoder.Close()
                        Return "Unable to open the WAVE file."
                    End If

                Else
                    Return ErrorMessage
                End If
            End If
        Catch ex As Exception
            Console.WriteLine("Play:Error   d   " & ex.Message)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' The order matters. The code clears m_Playing so no refill starts and the buffers that
    ''' waveOutReset returns are not refilled, then waits for any refill in progress. Only after
    ''' that does it unprepare and free the memory, then close the device.
    ''' </summary>
    Protected Sub StopPlay()
        Try
            If m_PlayerType = PlayerType.DirectXPlayer Then
                If Not p_Handle.Equals(IntPtr.Zero) Then

                    ConverterModule.kzDxPlayer_Stop(p_Handle)
                    ConverterModule.kzDxPlayer_FileClose(p_Handle)
                    p_Handle = IntPtr.Zero
                End If
                m_Playing = False
                m_Paused = False

            Else
                ' With no device handle there is nothing to release, so a second call does
                ' nothing.
                If Not WaveOutHandle.Equals(IntPtr.Zero) Then
                    m_Playing = False
                    m_Paused = False
                    While p_BufferFilling = True
                    End While
                    waveOutReset(WaveOutHandle)
                    FreeBuffer()
                    waveOutClose(WaveOutHandle)
                    m_WaveOut = IntPtr.Zero
                    ' The next Play makes a new decoder and spooler, so this one is closed and the
                    ' position returns to 0.
                    BufSpool.Clear()
                    PlayerParam.TimePosition = 0
                    Decoder.Close()
                End If
            End If
        Catch ex As Exception
            Console.WriteLine("StopPlay:Error       " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The size is in bytes. For 44100 Hz, 16-bit stereo, it is 44100*4*0.1 = 17640, which is
    ''' 4410 frames of 4 bytes.
    ''' </summary>
    Private Sub CalcBufferSize()
        m_BufferSize = CInt((m_Format.nSamplesPerSec * m_Format.nBlockAlign * BUFFER_SECONDS))
        ' Rounds down to whole frames: 11025 Hz 16-bit stereo gives 11025*4*0.1 = 4410, and 4410 -
        ' 4410 Mod 4 = 4408.
        m_BufferSize = m_BufferSize - (m_BufferSize Mod m_Format.nBlockAlign)
    End Sub
    ''' <summary>
    ''' Builds a PCM format (tag 1) from PlayerParam.AudioFormat. For 44100 Hz 16-bit stereo,
    ''' nBlockAlign = 2*(16\8) = 4 and nAvgBytesPerSec = 2*44100*2 = 176400.
    ''' </summary>
    Private Sub CreateWaveHeader()
        m_Format.nChannels = PlayerParam.AudioFormat.Channels
        m_Format.wBitsPerSample = PlayerParam.AudioFormat.BitDepth
        m_Format.nSamplesPerSec = PlayerParam.AudioFormat.SamplingRate
        m_Format.cbSize = CShort(Len(m_Format))
        m_Format.nAvgBytesPerSec = m_Format.nChannels * m_Format.nSamplesPerSec * (m_Format.wBitsPerSample \ 8)
        m_Format.nBlockAlign = CShort(m_Format.nChannels * (m_Format.wBitsPerSample \ 8))
        m_Format.wFormatTag = 1
    End Sub
    ''' <summary>
    ''' Does nothing while buffers already exist; otherwise pins hdr, gives each header m_BufferSize
    ''' bytes of unmanaged memory and prepares it with winmm. p_BufferFilling is raised meanwhile so
    ''' StopPlay and the Position setter wait until the loop ends.
    ''' </summary>
    Private Sub AllocBuffer()
        Dim i, result As Integer
        If m_OpenWaveout Then
            Exit Sub
        End If
        hHdr = System.Runtime.InteropServices.GCHandle.Alloc(hdr, System.Runtime.InteropServices.GCHandleType.Pinned)
        p_BufferFilling = True
        For i = 0 To NUM_BUFFERS - 1
            pmem(i) = Marshal.AllocHGlobal(m_BufferSize)
            hdr(i).lpData = pmem(i).ToInt64
            hdr(i).dwBufferLength = m_BufferSize
            hdr(i).dwFlags = 0
            hdr(i).dwLoops = 0
            result = waveOutPrepareHeader(WaveOutHandle, hdr(i), Len(hdr(i)))
            If result <> 0 Then
                Throw New System.Exception("Unable to prepare the WAVE buffers.")
            End If
        Next i
        p_BufferFilling = False
        m_OpenWaveout = True
    End Sub
    ''' <summary>
    ''' Only undoes a completed AllocBuffer: unprepares every header, frees each block and zeroes
    ''' its pmem slot, then unpins hdr. Errors on one buffer are ignored so the rest are still
    ''' released.
    ''' </summary>
    Private Sub FreeBuffer()
        Dim i, result As Integer
        If Not m_OpenWaveout Then
            Exit Sub
        End If
        For i = 0 To NUM_BUFFERS - 1
            Try
                result = waveOutUnprepareHeader(WaveOutHandle, hdr(i), Len(hdr(i)))
            Catch
            End Try
        Next i
        For i = 0 To NUM_BUFFERS - 1
            Try
                If Not pmem(i).Equals(IntPtr.Zero) Then
                    Marshal.FreeHGlobal(pmem(i))
                    pmem(i) = IntPtr.Zero
                End If
            Catch

            End Try
        Next i
        hHdr.Free()
        m_OpenWaveout = False
    End Sub
    ''' <summary>
    ''' Primes the device by treating each header as just finished, so the callback decodes and
    ''' writes the first NUM_BUFFERS chunks; later chunks follow real MM_WOM_DONE messages.
    ''' </summary>
    Private Sub FillBuffer()
        Dim i As Integer

        For i = 0 To NUM_BUFFERS - 1
            WaveCallBack(0, MM_WOM_DONE, 0, hdr(i), 0)
        Next i
    End Sub
    ''' <summary>
    ''' Called by winmm for each device message and by FillBuffer; only MM_WOM_DONE does work. It
    ''' tops up the spooler, takes up to m_BufferSize \ 2 Shorts, copies them into the header's
    ''' memory and hands the header back with waveOutWrite.
    ''' </summary>
    Private Sub WaveCallBack(ByVal hwo As Integer, ByVal uMsg As Integer, ByVal dwInstance As Integer, ByRef wavhdr As WAVEHDR, ByVal dwParam2 As Integer)
        Dim result As Integer
        Dim Samples() As Short
        Try
            If uMsg = MM_WOM_DONE Then
                ' StopPlay and the Position setter wait on this flag before resetting the
                ' device and freeing buffers. It is raised before m_Playing is read, so a stop
                ' that clears m_Playing either sees it or keeps this refill from starting.
                p_BufferFilling = True
                If m_Playing = True Then
                    ' Cleared on each refill while playing. Once decoding ends m_Playing is false,
                    ' later callbacks skip this block, and the flag stays set for the Playing
                    ' getter to read.
                    PlayerParam.DecoderEOF = False
                    ' Decodes 8192-sample blocks until the spooler holds at least m_BufferSize \ 2
                    ' Shorts. That is 8820 Shorts, or 17640 bytes, for 44.1 kHz stereo.
                    If BufSpool.BufferLength < (m_BufferSize) \ 2 Then

                        Do
                            result = Decoder.DecodeBlock(Samples, PlayerParam.BlockSize, 0)
                            ' A nonzero result ends decoding: m_Playing is cleared so no later
                            ' completion refills, and result goes back to 0 so what remains in the
                            ' spooler is still written below.
                            If result <> 0 Then
                                m_Playing = False
                                PlayerParam.DecoderEOF = True
                                result = 0
                                Exit Do
                            Else
                                BufSpool.AddBuffer(Samples)
                            End If

                        Loop While BufSpool.BufferLength < ((m_BufferSize) \ 2)
                    End If

                    If result = 0 Or BufSpool.BufferLength > 0 Then

                        ' Takes at most m_BufferSize \ 2 Shorts, 8820 for a 17640-byte buffer, and
                        ' fewer when the spooler holds less at the end.
                        BufSpool.GetBuffer(Samples, (m_BufferSize) \ 2)
                        Marshal.Copy(Samples, 0, New System.IntPtr(wavhdr.lpData), (Samples.Length))
                        ' Length in bytes is two per Short, so a short final chunk plays only its
                        ' real samples.
                        wavhdr.dwBufferLength = Samples.Length * 2
                        waveOutWrite(WaveOutHandle, wavhdr, Len(wavhdr))

                    End If
                End If

            End If
        Catch ex As Exception
            Console.WriteLine("WaveCallBack:Error        " & ex.Message)
        Finally
            ' Cleared on every path, errors included, so waiters in StopPlay and the Position
            ' setter are released.
            p_BufferFilling = False
        End Try
    End Sub
    Protected Property Paused() As Boolean
        Get
            Return m_Paused
        End Get
        Set(ByVal Value As Boolean)
            Try
                If m_PlayerType = PlayerType.DirectXPlayer Then
                    If Value = True Then
                        If Not p_Handle.Equals(IntPtr.Zero) Then
                            ConverterModule.kzDxPlayer_Pause(p_Handle)
                        End If
                    Else
                        If Not p_Handle.Equals(IntPtr.Zero) Then
                            ConverterModule.kzDxPlayer_Play(p_Handle)
                        End If
                    End If
                Else
                    ' Pausing reads Position while m_Paused is still false, so the time up to the
                    ' pause is added to TimePosition; resuming resets m_LastTime so the paused
                    ' span is not counted.
                    If Value = True Then
                        waveOutPause(WaveOutHandle)
                        Dim dummy As Integer = Me.Position
                    Else
                        waveOutRestart(WaveOutHandle)
                        m_LastTime = DateTime.Now
                    End If
                End If
                m_Paused = Value
            Catch ex As Exception
                Console.WriteLine("Paused:Error     " & ex.Message)
            End Try
        End Set

    End Property
    Public Property Position() As Integer
        Get
            If m_PlayerType = PlayerType.DirectXPlayer Then
                Return ConverterModule.kzDxPlayer_GetPosition(p_Handle)

            Else
                If m_OpenWaveout Then
                    Try
                        ' Time comes from the wall clock: each read while playing adds the
                        ' milliseconds since m_LastTime and moves m_LastTime on. For example,
                        ' TimePosition 1000 read 250 ms after the last read gives 1250, capped at
                        ' TimeLength.
                        If m_Playing And Not m_Paused Then
                            PlayerParam.TimePosition = CInt(PlayerParam.TimePosition + DateTime.Now.Subtract(m_LastTime).TotalMilliseconds)
                            m_LastTime = DateTime.Now
                        ElseIf Not m_Playing And Not m_Paused Then
                            ' Stopped and not paused, including after the end was reached, reports
                            ' 0.
                            PlayerParam.TimePosition = 0
                        End If

                        If PlayerParam.TimeLength < PlayerParam.TimePosition Then
                            PlayerParam.TimePosition = PlayerParam.TimeLength
                        End If
                        Return PlayerParam.TimePosition

                    Catch ex As Exception
                        Console.WriteLine("Get:Position:Error     " & ex.Message)
                        Return 0
                    End Try
                Else
                    Return 0
                End If
            End If

        End Get
        Set(ByVal Value As Integer)
            If m_PlayerType = PlayerType.DirectXPlayer Then
                ConverterModule.kzDxPlayer_SetPosition(p_Handle, Value)
                m_LastTime = DateTime.Now
                PlayerParam.TimePosition = Value
            Else
                ' With no device open (not yet played, or stopped) there is no queue to rebuild.
                If WaveOutHandle.Equals(IntPtr.Zero) Then Exit Property
                ' Seeking rebuilds the queue: refilling stops, the device is reset and buffers
                ' freed, the decoder seeks to Value, the spooler is emptied, and buffers are
                ' allocated and primed from the new point.
                m_Playing = False
                While p_BufferFilling = True
                End While
                waveOutReset(WaveOutHandle)
                FreeBuffer()
                PlayerParam.TimePosition = Value
                Decoder.Seek(Value)
                BufSpool.Clear()
                BufSpool.Create()
                AllocBuffer()
                m_Playing = True
                FillBuffer()
                m_LastTime = DateTime.Now
            End If
        End Set
    End Property
    Public ReadOnly Property Length() As Integer
        Get

            Return PlayerParam.TimeLength

        End Get
    End Property
    Public Property Volume() As Integer
        Get
            Dim vol As Integer
            ' Reads the low 16 bits of the device volume, the left channel in winmm's packing, and
            ' scales them to 0-100: 32768*100/65535 is about 50.0, giving 50.
            If m_PlayerType = PlayerType.AudioDecoder Then
                waveOutGetVolume(WaveOutHandle, vol)
                vol = (vol And &HFFFF)
                Return CInt(vol * 100 / 65535)
            ElseIf m_PlayerType = PlayerType.DirectXPlayer Then
                Return ConverterModule.kzDxPlayer_GetVolume(p_Handle)
            End If
            Return vol
        End Get
        Set(ByVal Value As Integer)
            If m_PlayerType = PlayerType.AudioDecoder Then
                If (Value < 0) OrElse (Value > 100) Then
                    Throw New ArgumentException
                End If
                ' The value is scaled to 0-65535 and put in both 16-bit halves: 50 gives
                ' CInt(32767.5) = 32768 and 32768 + 65536*32768 = &H80008000, while 100 gives
                ' &HFFFFFFFF. The Double sum goes through ToString and UInt32.Parse to reach the
                ' unsigned parameter.
                Value = CInt(Value * 65535 / 100)
                waveOutSetVolume(WaveOutHandle, UInt32.Parse((Value + (65536.0 * Value)).ToString))
            ElseIf m_PlayerType = PlayerType.DirectXPlayer Then
                ConverterModule.kzDxPlayer_SetVolume(p_Handle, Value)
            End If
        End Set
    End Property
    Private ReadOnly Property WaveOutHandle() As IntPtr
        Get
            Return m_WaveOut
        End Get
    End Property
    ''' <summary>
    ''' Polled state with side effects: it updates m_Playing and m_Paused from the player and raises
    ''' PlayedToLast when the end is seen.
    ''' </summary>
    Protected ReadOnly Property Playing() As Boolean
        Get
            Try
                If m_PlayerType = PlayerType.DirectXPlayer Then
                    ' The DirectX path counts as ended when position equals length. Otherwise
                    ' status 0 clears both flags, 1 sets m_Playing, and 2 sets m_Paused, after
                    ' which the getter returns False.
                    If Position = Length Then
                        RaiseEvent PlayedToLast()
                        m_Playing = False

                        Return False
                    Else

                        Select Case ConverterModule.kzDxPlayer_GetPlayStatus(p_Handle)
                            Case 0
                                m_Playing = False
                                m_Paused = False

                                Return False
                            Case 1
                                m_Playing = True
                                Return True
                            Case 2
                                m_Paused = True
                        End Select
                    End If

                Else


                    Dim tp As New MMTIME
                    tp.wType = TIME_BYTES

                    If waveOutGetPosition(WaveOutHandle, tp, Len(tp)) = 0 Then
                        ' A byte position of 0 means nothing has been played since the device was
                        ' opened or reset. While m_Playing is set the device is only starting, and
                        ' m_Playing stays set so the callback goes on refilling.
                        If tp.u = 0 And Not m_Playing Then

                            m_Playing = False
                            m_Paused = False

                            Return False
                        End If
                        ' If the played-byte count has not moved since the last poll, the decoder
                        ' has reached its end and no buffer is still queued, the queue has drained.
                        ' A paused device or two polls close together leave the count unmoved too.
                        If tp.u = LastWaveoutPos And PlayerParam.DecoderEOF And Not Array.Exists(hdr, Function(h As WAVEHDR) (h.dwFlags And WHDR_INQUEUE) <> 0) Then

                            ' For example, two polls both reading 352800 bytes, with DecoderEOF
                            ' set and no header in the queue, end playback here.
                            RaiseEvent PlayedToLast()
                            m_Playing = False

                            Return False
                        Else
                            LastWaveoutPos = tp.u
                            m_Playing = True
                            Return True
                        End If
                    Else
                        ' A failed position query counts as stopped.
                        m_Playing = False
                        m_Paused = False

                        Return False
                    End If
                End If
            Catch
                m_Playing = False
                m_Paused = False

                Return False
            End Try
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class
