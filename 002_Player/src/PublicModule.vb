' Maps audio file paths to the decoder's format types by extension, and format types to display
' names. PlayerCore uses both while it is built: the first to choose the decoder and the second to
' set AudioFormatName.
Imports System.IO

Imports kzDecoderCore

Public Module PublicModule

    Public Function FilepathToAudioformat(ByVal Path As String) As AudioFormatType
        ' The extension is everything after the last dot, lower-cased, so "Track.MP3" gives "mp3".
        ' With no dot, LastIndexOf returns -1 and the whole path is compared. If a folder name
        ' holds the only dot, the text compared includes the path separator and never matches.
        Dim Extension As String = Path.Substring(Path.LastIndexOf(".") + 1).ToLower
        Select Case Extension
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
                Return AudioFormatType.AVI
            Case "vqf"
                Return AudioFormatType.TwinVQ
            Case "wma", "asf", "wmv", "wm"
                Return AudioFormatType.WindowsMedia
            Case "flac"
                Return AudioFormatType.FLAC
            Case "kzt"
                Return AudioFormatType.KzTLA
            Case Else
                ' Any other extension throws a bare Exception, which makes PlayerCore's
                ' constructor fail before a decoder is created.
                Throw New Exception()
        End Select
    End Function
    ''' <summary>
    ''' Every type FilepathToAudioformat can return has a case here; any other value leaves the
    ''' result as Nothing.
    ''' </summary>
    Public Function AudioformatToFormatName(ByVal FormatType As AudioFormatType) As String
        Select Case FormatType
            Case AudioFormatType.AVI
                AudioformatToFormatName = "AVI"
            Case AudioFormatType.CDAudio
                AudioformatToFormatName = "AudioCD"
            Case AudioFormatType.Midi
                AudioformatToFormatName = "Midi"
            Case AudioFormatType.MonkeysAudio
                AudioformatToFormatName = "Monkey'sAudio"
            Case AudioFormatType.MpegAudio
                AudioformatToFormatName = "MpegAudio"
            Case AudioFormatType.OggVorbis
                AudioformatToFormatName = "OggVorbis"
            Case AudioFormatType.TwinVQ
                AudioformatToFormatName = "TwinVQ"
            Case AudioFormatType.Wave
                AudioformatToFormatName = "Wave"
            Case AudioFormatType.WindowsMedia
                AudioformatToFormatName = "WMA"

            Case AudioFormatType.FLAC
                AudioformatToFormatName = "FLAC"
            Case AudioFormatType.KzTLA
                AudioformatToFormatName = "KzT LosslessAudio"
        End Select
    End Function

End Module
