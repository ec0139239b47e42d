' Streams audio to a Windows wave-out device through winmm, feeding it from Short sample arrays
' that a handler supplies through the WaveCallback event. Open fixes the PCM format and the
' per-buffer byte size, opens the device with a function callback and prepares a fixed set of
' unmanaged buffers. Play primes every buffer by calling the callback procedure directly; after
' that, the device calls it each time a buffer finishes. The callback tops up a BufferSpooler from
' the event handler, copies one buffer's worth into the finished header and writes it back, or
' writes silence when the spooler is empty. m_Playing, m_Working and m_FillLock coordinate
' stopping and refilling between the caller's thread and the device's callback thread, and Close
' must come last.
#Region ">> Imports"
Imports System
Imports System.Threading
Imports System.Runtime.InteropServices
#End Region

#Region ">> End of Imports"

#Region ">>waveOut"
Public Class waveOut

#Region ">>Public Declare Functions of WINMM.DLL"
    <DllImport("winmm.dll", EntryPoint:="waveOutGetPosition", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutGetPosition(ByVal hWaveOut As IntPtr, ByRef lpInfo As MMTIME, ByVal uSize As Integer) As Integer
    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutOpen", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutOpen(ByRef hWaveOut As IntPtr, ByVal uDeviceID As Integer, ByRef format As WAVEFORMAT, ByVal dwCallback As WaveDelegate, ByRef fPlaying As Integer, ByVal dwFlags As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutPrepareHeader", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutPrepareHeader(ByVal hWaveIn As IntPtr, ByRef lpWaveInHdr As WAVEHDR, ByVal uSize As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutPrepareHeaderPtr", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutPrepareHeaderPtr(ByVal hWaveIn As IntPtr, ByVal lpWaveInHdr As Integer, ByVal uSize As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutReset", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutReset(ByVal hWaveIn As IntPtr) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutUnprepareHeader", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
    Private Shared Function waveOutUnprepareHeader(ByVal hWaveIn As IntPtr, ByRef lpWaveInHdr As WAVEHDR, ByVal uSize As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutClose", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutClose(ByVal hWaveIn As IntPtr) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutWrite", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutWrite(ByVal hWaveOut As IntPtr, ByRef lpWaveOutHdr As WAVEHDR, ByVal uSize As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutPause", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutPause(ByVal hWaveOut As IntPtr) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutRestart", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutRestart(ByVal hWaveOut As IntPtr) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutSetVolume", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutSetVolume(ByVal uDeviceID As IntPtr, ByVal dwVolume As UInteger) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutGetVolume", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutGetVolume(ByVal uDeviceID As IntPtr, ByRef lpdwVolume As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutBreakLoop", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutBreakLoop(ByVal hWaveOut As IntPtr) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutGetDevCapsA", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutGetDevCaps(ByVal uDeviceID As Integer, <MarshalAs(UnmanagedType.Struct)> ByRef lpCaps As WAVEOUTCAPS, ByVal uSize As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutGetID", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutGetID(ByVal hWaveOut As IntPtr, ByVal lpuDeviceID As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutGetNumDevs", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutGetNumDevs() As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutGetPitch", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutGetPitch(ByVal hWaveOut As IntPtr, ByVal lpdwPitch As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutGetPlaybackRate", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutGetPlaybackRate(ByVal hWaveOut As IntPtr, ByVal lpdwRate As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutMessage", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutMessage(ByVal hWaveOut As IntPtr, ByVal msg As Integer, ByVal dw1 As Integer, ByVal dw2 As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutSetPitch", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutSetPitch(ByVal hWaveOut As IntPtr, ByVal dwPitch As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutSetPlaybackRate", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutSetPlaybackRate(ByVal hWaveOut As IntPtr, ByVal dwRate As Integer) As Integer

    End Function
    <DllImport("winmm.dll", EntryPoint:="waveOutSetVolume", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.Winapi)> _
        Private Shared Function waveOutSetVolume(ByVal uDeviceID As IntPtr, ByVal dwVolume As Integer) As Integer

    End Function
#End Region


#Region ">> Structures of WINMM.DLL"
    ''' <summary>
    ''' Passed to waveOutGetPosition with wType set to TIME_BYTES, so u comes back holding the
    ''' played position in bytes.
    ''' </summary>
    Private Structure MMTIME
        Friend wType As Integer
        Friend u As Integer
        Friend x As Integer
    End Structure

    Private Structure WAVEFORMAT
        Friend wFormatTag As Short
        Friend nChannels As Short
        Friend nSamplesPerSec As Integer
        Friend nAvgBytesPerSec As Integer
        Friend nBlockAlign As Short
        Friend wBitsPerSample As Short
        Friend cbSize As Short
    End Structure

    ''' <summary>
    ''' One per buffer, kept in the pinned m_hdr array; lpData holds the address of that buffer's
    ''' unmanaged memory, and dwBufferLength is rewritten before every write to the number of bytes
    ''' actually copied in.
    ''' </summary>
    Private Structure WAVEHDR
        Friend lpData As Long
        Friend dwBufferLength As Integer
        Friend dwBytesRecorded As Integer
        Friend dwUser As Integer
        Friend dwFlags As Integer
        Friend dwLoops As Integer
        Friend lpNext As Integer
        Friend Reserved As Integer
    End Structure

    Private Structure WAVEOUTCAPS
        Friend wMid As Short
        Friend wPid As Short
        Friend vDriverVersion As Integer
        <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=64)> Public szPname As String
        Friend dwFormats As Integer
        Friend wChannels As Short
        Friend dwSupport As Short
    End Structure
#End Region

#Region ">> Private Constants"
    Private Const CALLBACK_WINDOW As Integer = &H10000
    Private Const CALLBACK_FUNCTION As Integer = &H30000
    Private Const MMIO_READ As Integer = &H0
    Private Const MMIO_FINDCHUNK As Integer = &H10
    Private Const MMIO_FINDRIFF As Integer = &H20
    Private Const MM_WOM_OPEN As Integer = &H3BB
    Private Const MM_WOM_CLOSE As Integer = &H3BC
    Private Const MM_WOM_DONE As Integer = &H3BD
    Private Const MMSYSERR_NOERROR As Integer = 0
    Private Const SEEK_CUR As Integer = 1
    Private Const SEEK_END As Integer = 2
    Private Const SEEK_SET As Integer = 0
    Private Const TIME_BYTES As Integer = 4
    Private Const TIME_MS As Integer = 1
    Private Const WHDR_DONE As Integer = 1
    Private Const WAVE_MAPPER As Long = -1
#End Region

#Region ">> Private Variables"
    ''' <summary>
    ''' Read only by Open, so it must be set before Open to take effect; an index from
    ''' GetAudioDeviceList selects that device.
    ''' </summary>
    Public DeviceID As Integer = WAVE_MAPPER


    Private m_DeviceHandle As IntPtr

    Private m_Format As WAVEFORMAT


    ''' <summary>
    ''' Bytes per device buffer, computed in Open; also the size passed to WaveCallback handlers and
    ''' the length of each silence block.
    ''' </summary>
    Private m_BufferSize As Integer

    ''' <summary>
    ''' True while the callback is filling a header; WaitWorkFinish polls it so that StopPlaying
    ''' does not reset the device in the middle of a fill.
    ''' </summary>
    Private m_Working As Boolean = False


    ''' <summary>
    ''' Guards AllocBuffer and FreeBuffer so that each runs only once per allocation, whatever order
    ''' Open, Play, Reset and Close call them in.
    ''' </summary>
    Private m_Alloced As Boolean = False


    ''' <summary>
    ''' The callback ignores finished buffers unless this is True, which is what stops refilling
    ''' once Pause, StopPlaying, Reset or Close clears it.
    ''' </summary>
    Private m_Playing As Boolean = False
    Private m_hHdr As GCHandle
    Private m_hdr() As WAVEHDR
    Private m_pmem() As IntPtr
    ''' <summary>
    ''' Counts silence writes in a row; a real write sets it back to 0, and reaching NUM_BUFFERS
    ''' marks EndOfMedia.
    ''' </summary>
    Private m_UnprepBufferCount As Integer = 0
    Private m_FillLock As New Object
    ''' <summary>
    ''' Queue between the WaveCallback handler, which adds arrays of any length, and the device,
    ''' which takes them a buffer at a time.
    ''' </summary>
    Private BufSpool As BufferSpooler = Nothing

#End Region

#Region ">> Public Constants"
    ''' <summary>
    ''' The arrays are sized from this value in AllocBuffer, and FreeBuffer loops over it again, so
    ''' change it only while no buffers are allocated.
    ''' </summary>
    Public NUM_BUFFERS As Integer = 6
    ''' <summary>
    ''' Read only in Open when the buffer size is computed.
    ''' </summary>
    Public BUFFER_SECONDS As Single = 0.5F
#End Region

#Region ">> Declared Enum"
    Public Enum waveOutStatus
        Playing = 0
        Stopping = 1
        Pausing = 2
    End Enum

#End Region

#Region ">> Declare Event Delegates"
    Private Delegate Sub WaveDelegate(ByVal hwo As Integer, _
        ByVal uMsg As Integer, ByVal dwInstance As Integer, _
        ByRef wavhdr As WAVEHDR, ByVal dwParam2 As Integer)
    ''' <summary>
    ''' Held in a field so the delegate passed to waveOutOpen is not garbage-collected while the
    ''' device can still call it.
    ''' </summary>
    Private m_waveDelegate As WaveDelegate

#End Region

#Region ">> Declare Events"
    ''' <summary>
    ''' A handler sets Buffer to the next samples, or leaves it Nothing when it has none for now; it
    ''' can run on the device's callback thread or, during priming, on the thread that called Play.
    ''' </summary>
    Public Event WaveCallback(ByRef Buffer As Short(), ByVal bytSize As Integer)
    Public Event StatusChange(ByVal Status As waveOutStatus)

#End Region

#Region ">> Required Methods"

    ''' <summary>
    ''' Names come back in device-ID order, so an index into the result can be assigned to DeviceID;
    ''' the result is Nothing when no output device exists.
    ''' </summary>
    Public Function GetAudioDeviceList(
                    ) As String()

        Dim DeviceList As String()
        Dim wCaps As WAVEOUTCAPS
        Dim num As Integer

        num = waveOutGetNumDevs()
        If num <= 0 Then
            Return Nothing
        End If

        ReDim DeviceList(num - 1)

        For c As Integer = 0 To num - 1
            waveOutGetDevCaps(c, wCaps, 88)
            DeviceList(c) = wCaps.szPname
        Next

        Return DeviceList

    End Function

    Private m_EndOfMedia As Boolean = False
    ''' <summary>
    ''' Set by the callback once every buffer in a row has gone out as silence.
    ''' </summary>
    Public ReadOnly Property EndOfMedia(
                    ) As Boolean
        Get
            Return m_EndOfMedia
        End Get
    End Property

#Region ">> Required Method for Initialization"
    ''' <summary>
    ''' Returns the waveOutOpen result, but buffers are allocated whatever that result is.
    ''' </summary>
    Public Function Open( _
                    ByVal SamplingRate As Integer, _
                    ByVal Resolution As Short, _
                    ByVal Channels As Short _
                    ) As Integer
        ' Raises the priority of the thread that calls Open, not of the device's callback thread.
        Thread.CurrentThread.Priority = ThreadPriority.Highest
        m_Format.nChannels = Channels
        m_Format.wBitsPerSample = Resolution
        m_Format.nSamplesPerSec = SamplingRate
        m_Format.cbSize = Marshal.SizeOf(m_Format)
        m_Format.nAvgBytesPerSec = Channels * SamplingRate * (Resolution \ 8)
        m_Format.nBlockAlign = Channels * (Resolution \ 8)
        m_Format.wFormatTag = 1 ' PCM

        ' Example: 11025 Hz stereo 16-bit gives nBlockAlign 4 and 11025*4*0.5 = 22050 bytes; the
        ' next line trims that to 22048 so that each buffer holds whole sample frames.
        m_BufferSize = m_Format.nSamplesPerSec * m_Format.nBlockAlign * BUFFER_SECONDS
        m_BufferSize = m_BufferSize - (m_BufferSize Mod m_Format.nBlockAlign)

        ' Must exist before waveOutOpen, because the device may call back as soon as it opens.
        m_waveDelegate = New WaveDelegate(AddressOf WaveCallBackProc)
        Dim result As Integer
        result = waveOutOpen( _
            m_DeviceHandle, DeviceID, m_Format, _
            m_waveDelegate, 0, CALLBACK_FUNCTION)
        AllocBuffer()
        System.Console.WriteLine("> WAVOUT OPEN")
        Return result
    End Function
#End Region

#Region ">> Required Methods for Playback"
    ''' <summary>
    ''' Setting m_Playing first matters: FillBuffer goes through the callback, which does nothing
    ''' while m_Playing is False.
    ''' </summary>
    Public Sub Play()
        m_Playing = True
        FillBuffer()
    End Sub

    Public Function Pause() As Integer
        m_Playing = False
        Return waveOutPause(m_DeviceHandle)
    End Function

    Public Function ResumePlaying() As Integer
        m_Playing = True
        Return waveOutRestart(m_DeviceHandle)
    End Function

    ''' <summary>
    ''' The order matters: clearing m_Playing keeps buffers returned by waveOutReset from being
    ''' refilled, pausing stops output, and waiting for any fill in progress keeps the reset from
    ''' cutting into a header being written.
    ''' </summary>
    Public Function StopPlaying() As Integer
        m_Playing = False
        waveOutPause(m_DeviceHandle)
        WaitWorkFinish()
        Return waveOutReset(m_DeviceHandle)
    End Function

    ''' <summary>
    ''' Throws away queued audio and rebuilds the buffers with a fresh spooler, leaving the device
    ''' open and stopped; Play must be called again to restart priming.
    ''' </summary>
    Public Function Reset()
        m_Playing = False
        StopPlaying()
        BufSpool.Clear()
        BufSpool = Nothing
        BufSpool = New BufferSpooler
        StopPlaying()

        FreeBuffer()
        AllocBuffer()
    End Function


    ''' <summary>
    ''' Returns milliseconds played, or 0 when no device is open or the call throws (Nothing
    ''' converts to 0 for an Integer).
    ''' </summary>
    Public Function GetWaveOutPosition() As Integer
        Dim Position As MMTIME

        Position.wType = TIME_BYTES

        If IntPtr.Zero.Equals(m_DeviceHandle) Then
            Return 0
        End If
        Try
            Call waveOutGetPosition(m_DeviceHandle, Position, Marshal.SizeOf(Position))
        Catch
            Return Nothing
        End Try

        ' Example: 176400 bytes at nBlockAlign 4 and 44100 Hz gives 44100 frames, then
        ' 44100*1000/44100 = 1000 ms.
        Return ((Position.u / m_Format.nBlockAlign) * 1000) / (m_Format.nSamplesPerSec)
    End Function

#End Region

#Region ">> Required Method to Close The Device"
    ''' <summary>
    ''' Buffers are unprepared and freed before the handle is closed, and the handle is zeroed so
    ''' that Playing and GetWaveOutPosition then return early.
    ''' </summary>
    Public Function Close()
        Dim Result As Integer

        m_Playing = False
        StopPlaying()
        FreeBuffer()
        Result = waveOutClose(m_DeviceHandle)
        m_DeviceHandle = IntPtr.Zero

        System.Console.WriteLine("> WAVOUT CLOSE")
        Return Result
    End Function
#End Region

#End Region


    ''' <summary>
    ''' Polls without sleeping for at most about 2 seconds, then clears m_Working anyway so that a
    ''' stuck fill cannot block StopPlaying for ever.
    ''' </summary>
    Private Sub WaitWorkFinish()
        Dim T1 As Date
        T1 = Date.Now()

        Do While m_Working = True
            If Date.Now.Subtract(T1).TotalSeconds > 2 Then
                Exit Do
            End If
        Loop
        m_Working = False
    End Sub


    ''' <summary>
    ''' True whenever a position query on the open handle succeeds, so it also reports True while
    ''' the device is paused or idle.
    ''' </summary>
    Public ReadOnly Property Playing(
                    ) As Boolean
        Get
            Dim Position As MMTIME
            Position.wType = TIME_BYTES
            If IntPtr.Zero.Equals(m_DeviceHandle) Then
                Return False
            End If

            Return (waveOutGetPosition(m_DeviceHandle, Position, Marshal.SizeOf(Position)) = MMSYSERR_NOERROR)
        End Get
    End Property

#Region ">> Preparation of Stream Buffers"

#Region ">> Allocation Buffers"
    ''' <summary>
    ''' A no-op if the buffers already exist, so FillBuffer and Reset can call it freely.
    ''' </summary>
    Private Sub AllocBuffer()
        Dim X As Integer
        Dim Result As Integer

        If m_Alloced = True Then Exit Sub

        ReDim m_pmem(NUM_BUFFERS - 1)
        ReDim m_hdr(NUM_BUFFERS - 1)
        ' Pinning keeps the header array from being moved by the garbage collector while the
        ' device holds the headers' addresses between write and completion.
        m_hHdr = GCHandle.Alloc(m_hdr, GCHandleType.Pinned)
        BufSpool = New BufferSpooler
        BufSpool.Create()


        For X = 0 To (NUM_BUFFERS - 1)
            m_pmem(X) = Marshal.AllocHGlobal(m_BufferSize)

            m_hdr(X).lpData = m_pmem(X).ToInt64()
            m_hdr(X).dwBufferLength = m_BufferSize
            m_hdr(X).dwFlags = 0
            m_hdr(X).dwLoops = 0


            Result = waveOutPrepareHeader(m_DeviceHandle, m_hdr(X), Marshal.SizeOf(m_hdr(X)))

            ' m_Alloced is forced to True so that FreeBuffer does not exit early; entries of
            ' m_pmem not yet allocated are still IntPtr.Zero and are skipped there.
            If Result <> MMSYSERR_NOERROR Then
                ' What this call has allocated so far is freed before failing.
                m_Alloced = True
                FreeBuffer()
                Throw New Exception("Unable to prepare the WAVE buffers.")
            End If
        Next
        m_Alloced = True
    End Sub
#End Region

#Region ">> Deallocation of the Buffers"
    ''' <summary>
    ''' Headers are all unprepared before any memory is freed, and per-buffer errors are swallowed
    ''' so that one failure does not leak the rest.
    ''' </summary>
    Private Sub FreeBuffer()
        Dim X As Integer

        If m_Alloced = False Then Exit Sub

        For X = 0 To (NUM_BUFFERS - 1)
            Try
                waveOutUnprepareHeader(m_DeviceHandle, m_hdr(X), Marshal.SizeOf(m_hdr(X)))
            Catch
            End Try
        Next

        For X = 0 To (NUM_BUFFERS - 1)
            Try
                If m_pmem(X).Equals(System.IntPtr.Zero) = False Then
                    Marshal.FreeHGlobal(m_pmem(X))
                    ' Zeroing the pointer keeps a later pass from freeing the same block twice.
                    m_pmem(X) = System.IntPtr.Zero
                End If
            Catch
            End Try
        Next
        m_hHdr.Free()
        BufSpool.Clear()
        BufSpool = Nothing
        m_Alloced = False
    End Sub
#End Region

#Region ">> Initial Load of Stream Buffers"
    ''' <summary>
    ''' Primes playback by treating every header as just finished, so each is filled and written
    ''' once; from then on the device's callbacks keep the cycle going.
    ''' </summary>
    Private Sub FillBuffer()
        Dim X As Integer

        If m_Alloced = False Then AllocBuffer()

        For X = 0 To (NUM_BUFFERS - 1)
            WaveCallBackProc(0, MM_WOM_DONE, 0, m_hdr(X), X + 1)
        Next

    End Sub
#End Region

#End Region

#Region ">> WaveProc Callback Procedures"

    Private Sub WaveCallBackProc(ByVal hwo As Integer, ByVal uMsg As Integer, ByVal dwInstance As Integer, ByRef wavhdr As WAVEHDR, ByVal dwParam2 As Integer)
        Dim Result As Integer
        Dim curBuffer() As Short
        Dim Locked As Boolean = False
        Try
            ' Only finished-buffer messages are handled, and only while playing; any other
            ' message, or a call after a stop, leaves the header idle.
            If uMsg = MM_WOM_DONE And m_Playing = True Then

                ' Fills are serialized by m_FillLock, so the priming in Play and the device's
                ' callbacks never fill at once. m_Working tells StopPlaying a fill is in progress.
                Monitor.Enter(m_FillLock, Locked)
                m_Working = True

                ' The threshold m_BufferSize \ 2 is the number of Short samples that fill one
                ' buffer, e.g. 88200 bytes holds 44100 samples.
                If BufSpool.BufferLength < (m_BufferSize \ 2) Then
                    Try
                        ' Asks the handler repeatedly until the spooler holds a full buffer or the
                        ' handler returns Nothing.
                        Do
                            curBuffer = Nothing
                            RaiseEvent WaveCallback(curBuffer, m_BufferSize)
                            If curBuffer Is Nothing Then
                                Exit Do
                            Else
                                BufSpool.AddBuffer(curBuffer)
                                If BufSpool.BufferLength >= (m_BufferSize \ 2) Then
                                    Exit Do
                                End If
                            End If
                        Loop
                    Catch ex As Exception
                        System.Console.WriteLine("No.2   " & ex.Message)
                    End Try

                End If

                If BufSpool.BufferLength > 0 Then

                    Try
                        m_UnprepBufferCount = 0
                        ' Takes at most one buffer's worth of samples; fewer come back when the
                        ' spooler holds less.
                        BufSpool.GetBuffer(curBuffer, (m_BufferSize \ 2))
                        Marshal.Copy(curBuffer, 0, New IntPtr(wavhdr.lpData), curBuffer.Length)
                        ' Shorts are two bytes each, so 44100 samples give a write of 88200 bytes.
                        wavhdr.dwBufferLength = curBuffer.Length * 2
                        Result = waveOutWrite(m_DeviceHandle, wavhdr, Marshal.SizeOf(wavhdr))
                    Catch ex As Exception
                        System.Console.WriteLine("No.1    " & ex.Message)
                    End Try

                Else
                    System.Console.WriteLine("UnderBuffer:" & BufSpool.BufferLength)
                    ' The header goes back to the device with a block of silence, so it comes back
                    ' and is filled again once the handler has data.
                    Marshal.Copy(New Byte(m_BufferSize - 1) {}, 0, New IntPtr(wavhdr.lpData), m_BufferSize)
                    wavhdr.dwBufferLength = m_BufferSize
                    Result = waveOutWrite(m_DeviceHandle, wavhdr, Marshal.SizeOf(wavhdr))

                    m_UnprepBufferCount = (m_UnprepBufferCount + 1)
                    ' Example with 6 buffers: six silence writes with no real write between them
                    ' set EndOfMedia.
                    If m_UnprepBufferCount = NUM_BUFFERS Then
                        m_EndOfMedia = True
                    End If


                End If
            End If

        Catch ex As Exception
            System.Console.WriteLine("WaveCallBack:Error        " & ex.Message)
        Finally
            ' This is cleared, and the lock released, even after an exception so neither
            ' StopPlaying's WaitWorkFinish nor the next fill is held up.
            m_Working = False
            If Locked Then Monitor.Exit(m_FillLock)
        End Try
    End Sub
#End Region

End Class
#End Region
#End Region
