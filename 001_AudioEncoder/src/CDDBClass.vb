' Reads a CD's table of contents and looks the disc up on a CDDB server over a line-based TCP text
' protocol. The expected call order is GetCDInfo, then ConnectServer, GetDataQuery, ReadData with
' a chosen match, and finally ConnectionClose. Every step shares p_CDInfo and the open p_Stream.
' GetCDInfo fills the disc ID and track layout, GetDataQuery adds the candidate matches, and
' ReadData adds the category, artist and titles. Each public function returns 0 on success and a
' negative code naming the step that failed, and reports progress through ChangeStatus.
Imports System.Net.Sockets

Public Class CDDBClass

#Region " 構造体"

    ''' <summary>
    ''' Filled in stages: GetCDInfo sets DiscID, TotalTracks, OffsetOfTracks and TotalPlayingLength,
    ''' GetDataQuery sets QueryLists, and ReadData sets Category, DiscTitle, DiscAuther and
    ''' TrackTitles.
    ''' </summary>
    Public Structure CDDetailedInfo
        Public DiscID As String
        Public TotalTracks As Integer
        Public TotalPlayingLength As Integer
        Public OffsetOfTracks() As Integer
        Public QueryLists() As String 'Query送信時の戻り値配列
        Public Category As String
        Public DiscTitle As String
        Public DiscAuther As String
        Public TrackTitles() As String
    End Structure

#End Region

#Region " Events"

    ''' <summary>
    ''' Raised synchronously on whatever thread calls the method, so a form handler must marshal it
    ''' to its own thread.
    ''' </summary>
    Public Event ChangeStatus(ByVal Msg As String)

#End Region

#Region " インスタンス変数"

    Private p_UserName As String
    Private Const p_ClientName As String = "audioencoder"
    Public Const p_ClientVer As String = "204"
    Private p_Tcp As TcpClient = Nothing
    Private p_Stream As NetworkStream
    Private p_CDInfo As CDDetailedInfo
    ''' <summary>
    ''' Every command sent to the server ends with CR LF.
    ''' </summary>
    Private Const CrLf As String = ControlChars.CrLf

#End Region

#Region " プロパティ"

    Public Property UserName() As String
        Get
            Return p_UserName
        End Get
        Set(ByVal Value As String)
            ' Spaces are removed because the hello command separates its fields with spaces, and a
            ' space inside the name would shift the host, client name and version.
            Value = Value.Replace(" ", "")
            p_UserName = Value
        End Set
    End Property

    Public ReadOnly Property CDInfo() As CDDetailedInfo
        Get
            ' Returns a copy of the structure, but its arrays are still the ones the class keeps
            ' filling.
            Return p_CDInfo
        End Get
    End Property

#End Region

#Region " CDDBクラス"

    Public Sub New(ByVal strUserName As String)
        UserName = strUserName
    End Sub

#End Region

#Region " CDから情報を取得する"

    Public Function GetCDInfo(ByVal DriveIndex As Integer) As Integer
        Dim hCD As IntPtr
        RaiseEvent ChangeStatus("Reading CD")
        Try
            ' A non-zero open result returns -1 without a close, since no handle was obtained;
            ' every path after a successful open closes the handle before returning.
            If 0 = ConverterModule.kzAkRip_OpenCD(hCD, DriveIndex, 26, 0) Then
                Dim readArray(3) As Byte
                If ConverterModule.kzAkRip_GetDiskID(hCD, readArray(0), readArray(1), readArray(2), readArray(3)) >= 0 Then
                    ' On a little-endian machine the four bytes become one UInt32. It is widened
                    ' to Int64 so "x8" prints it unsigned, in lowercase hex padded to the 8 digits
                    ' of a disc ID. Bytes 0C 0B 0E 8A give "8a0e0b0c", 03 06 00 0A "0a000603".
                    Dim DiscIDValue As Int64 = Convert.ToInt64(BitConverter.ToUInt32(readArray, 0))

                    p_CDInfo.DiscID = DiscIDValue.ToString("x8")
                    Dim TotalTracks As Integer = ConverterModule.kzAkRip_GetTrackNum(hCD)
                    If 0 < TotalTracks Then
                        p_CDInfo.TotalTracks = TotalTracks

                        ' Reallocated on every read, with one offset per track.
                        ReDim p_CDInfo.OffsetOfTracks(TotalTracks - 1)

                        'TOCの列挙
                        For index As Integer = 0 To TotalTracks - 1
                            p_CDInfo.OffsetOfTracks(index) = ConverterModule.kzAkRip_GetTrackAdrs(hCD, index)
                        Next
                        ' The address at index TotalTracks, one past the last track, minus the
                        ' first track's address, integer-divided by the 75 frames of a CD second,
                        ' gives seconds; addresses 150 and 270150 give 3600.
                        p_CDInfo.TotalPlayingLength = (ConverterModule.kzAkRip_GetTrackAdrs(hCD, TotalTracks) - ConverterModule.kzAkRip_GetTrackAdrs(hCD, 0)) \ 75

                        ConverterModule.kzAkRip_CloseCD(hCD)
                        hCD = Nothing

                        Return 0
                    Else
                        ConverterModule.kzAkRip_CloseCD(hCD)
                        hCD = Nothing
                        Return -3
                    End If
                Else
                    ConverterModule.kzAkRip_CloseCD(hCD)
                    hCD = Nothing
                    Return -2
                End If
            Else
                Return -1
            End If
        Catch
            Try
                ConverterModule.kzAkRip_CloseCD(hCD)
                hCD = Nothing
            Catch
            End Try
            Return -1000
        End Try
    End Function

#End Region

#Region " CDDBに接続する"

    Public Function ConnectServer() As Integer
        Dim ClientHost As String
        Try
            ' An empty host name returns -1000 and leaves this client unconnected.
            p_Tcp = New TcpClient()
            ClientHost = System.Net.Dns.GetHostName
            ClientHost = ClientHost.Replace(" ", "")
            If ClientHost = "" Then Throw New Exception
        Catch
            Return -1000
        End Try

        Dim Reply As String

        Try
            RaiseEvent ChangeStatus("Connecting...")
            ' Server and port come from the settings file, with the shown defaults when they are
            ' absent.
            p_Tcp.Connect(IniManager.ReadString("DATA", "CDDBServer", "cddb.intnl.com"), IniManager.ReadInteger("DATA", "CDDBPort", 8880))
            p_Stream = p_Tcp.GetStream()
        Catch ex As Exception
            ' ConnectionClose closes only a connection that has a stream.
            p_Tcp.Close()
            Return -2
        End Try

        'Success Code
        Try
            Reply = ReceiveDataToString()
            If Reply = "" Then Throw New Exception
            ' Any greeting beginning with "20" is accepted; a reply shorter than two characters
            ' throws and also returns -3.
            If Reply.Substring(0, 2) <> "20" Then Throw New Exception
            RaiseEvent ChangeStatus("Connected")
        Catch
            Return -3
        End Try


        Try
            'ClinetHello, user-name, client name, client ver
            RaiseEvent ChangeStatus("cddb hello")
            SendStringData("cddb hello " & Me.UserName & " " & ClientHost & " " & p_ClientName & " " & p_ClientVer & CrLf)
        Catch
            Return -4
        End Try

        'Success Code
        Try
            Reply = ReceiveDataToString()
            If Reply = "" Then Throw New Exception
            If Reply.Substring(0, 2) <> "20" Then Throw New Exception
            RaiseEvent ChangeStatus("Handshake successful")
        Catch
            Return -4
        End Try

        Return 0


    End Function

#End Region

#Region " CDDBからデータを受け取る"

    Private Function ReceiveDataToString() As String

        Dim strBuffer As String
        Dim bytesBuffer() As Byte
        ' Each Read takes at most 16385 bytes, appended into a 32768-byte buffer.
        Dim bytesData(16384) As Byte
        bytesBuffer = New Byte(32767) {}
        Dim bytesAll As Integer
        Dim bytesRead As Integer
        bytesRead = 0 : bytesAll = 0
        Dim startTime As DateTime = DateTime.Now
        Do
            ' Blocks until data arrives; 0 means the server closed the stream, which ends the loop
            ' with whatever has been received.
            bytesRead = p_Stream.Read(bytesData, 0, bytesData.Length)

            If bytesRead <= 0 Then Exit Do

            'バッファにコピー
            System.Array.Copy(bytesData, 0, bytesBuffer, bytesAll, bytesRead)
            bytesAll = bytesAll + bytesRead
            '文字列に変換
            strBuffer = System.Text.Encoding.Default.GetString( _
            bytesBuffer, 0, bytesAll)
            ' Reading stops on any code but 210 to 219, a one-line reply (errors such as 401 or 500
            ' too), or on a code from 210 to 219 once CR LF followed by "." has arrived, which ends
            ' a multi-line reply.
            Select Case strBuffer.TrimEnd(ControlChars.Cr).Length > 2
                Case True
                    Dim strValue As String = strBuffer.TrimEnd(ControlChars.Cr)
                    ' The length test guarantees three characters for Substring, but a reply that
                    ' does not start with digits makes CInt throw to the caller.
                    Dim MsgNum As Integer = CInt(strValue.Substring(0, 3))
                    Select Case True
                        Case Not (209 < MsgNum And MsgNum < 220) OrElse _
                                    (209 < MsgNum And MsgNum < 220 AndAlso strValue.LastIndexOf(".") >= 2 AndAlso strValue.Substring(strValue.LastIndexOf(".") - 2, 3) = CrLf & ".")
                            Exit Do
                    End Select
            End Select
        Loop

        Return System.Text.Encoding.Default.GetString(bytesBuffer, 0, bytesAll)
    End Function

#End Region

#Region " CDDBにデータを送る"

    Private Sub SendStringData(ByVal Data As String)

        Dim SendBytes As [Byte]() = System.Text.Encoding.Default.GetBytes(Data)

        'ストリームに書き込み
        p_Stream.Write(SendBytes, 0, SendBytes.Length)

    End Sub

#End Region

#Region " ディスクの識別を入力し、CDDBデータベースから、トラックのリストを取得"

    ''' <summary>
    ''' ディスクの識別を入力し、CDDBデータベースから、トラックのリストを取得する
    ''' </summary>
    Public Function GetDataQuery() As Integer

        '200 success
        '202 no match for disc ID
        Dim CDIndex As Integer
        Dim Reply As String

        Dim QueryCommand As String


        Try

            ' Three tracks at 150, 20000 and 40000 with length 1536 give "cddb query 0a000603 3
            ' 150 20000 40000 1536" followed by CR LF.
            QueryCommand = "cddb query " & p_CDInfo.DiscID & " " & p_CDInfo.TotalTracks & " "
            For I As Integer = 1 To p_CDInfo.TotalTracks
                QueryCommand = QueryCommand & CStr(p_CDInfo.OffsetOfTracks(I - 1)) & " "
            Next

            QueryCommand = QueryCommand & CStr(p_CDInfo.TotalPlayingLength) & CrLf

        Catch
            Return -1
        End Try

        Try
            RaiseEvent ChangeStatus("cddb query")

            SendStringData(QueryCommand)
        Catch
            Return -2
        End Try

        'Success Code
        Try
            Reply = ReceiveDataToString()
            If Reply = "" Then Throw New Exception

            Dim ReplyCode As String
            ReplyCode = Reply.Substring(0, 3)
            Select Case ReplyCode
                Case "200"
                    ReDim p_CDInfo.QueryLists(0)
                    ' "200 rock 0a000603 Artist / Album" stores "rock 0a000603 Artist / Album",
                    ' the first line without its code.
                    p_CDInfo.QueryLists(0) = CStr(Reply.Split(ControlChars.Cr).GetValue(0)).Substring(4)
                Case "202"

                    Return -4
                Case "211"
                    ' Splitting on CR leaves each later line starting with LF. "211 x", "rock id1
                    ' A", "misc id2 B", "." with a final CR LF splits into 5 pieces, giving upper
                    ' bound 1 and two matches, from pieces 1 and 2 with the LF removed.
                    ReDim p_CDInfo.QueryLists((Reply.Split(ControlChars.Cr).Length - 4))

                    For CDIndex = 0 To UBound(p_CDInfo.QueryLists)
                        p_CDInfo.QueryLists(CDIndex) = CStr(Reply.Split(ControlChars.Cr).GetValue(CDIndex + 1)).Substring(1)
                    Next
                Case Else
                    Throw New Exception
            End Select

        Catch
            Return -3
        End Try

        Return 0
    End Function

#End Region

#Region " CDDBデータベースからCDの情報を取得する"

    ''' <summary>
    ''' CDDBデータベースからCDの情報を取得する
    ''' </summary>
    ''' <param name="index">検索された結果から一つを選ぶ番号</param>
    Public Function ReadData(ByVal index As Integer) As Integer

        ' Needs an open stream and at least one match from GetDataQuery. A negative index passes
        ' these checks but throws at the send and returns -1.
        If p_Stream Is Nothing Then Return -1000
        If p_CDInfo.QueryLists Is Nothing Then Return -1000
        If p_CDInfo.QueryLists.Length = 0 Then Return -1000
        If p_CDInfo.QueryLists.Length - 1 < index Then Return -1000

        Dim Msg As String
        Dim Lines() As String
        Dim lngCounter As Integer
        Try

            RaiseEvent ChangeStatus("cddb read")
            ' The first field of the chosen match is its category, and it is sent with the ID
            ' computed from the disc.
            SendStringData("cddb read " & p_CDInfo.QueryLists(index).Split(" ").GetValue(0) & " " & p_CDInfo.DiscID & CrLf)
        Catch
            Return -1
        End Try

        Try
            Msg = ReceiveDataToString()
            If Msg = "" Then Throw New Exception
            Dim StartNumber As String
            StartNumber = Msg.Substring(0, 3)
            If StartNumber <> "210" Then Throw New Exception

        Catch
            Return -2

        End Try


        Try
            ' Every line after the first starts with LF, which the Substring(1) below removes.
            ' Lines of seven characters or fewer are skipped, so at least six remain for the key
            ' test.
            Lines = Msg.Split(ControlChars.Cr)

            lngCounter = 0
            ' Cleared for each read, so joined titles start from Nothing; "TTITLE0=Intro" stores
            ' "Intro" at index 0.
            ReDim p_CDInfo.TrackTitles(p_CDInfo.TotalTracks - 1)
            For lngIndex As Integer = 0 To Lines.Length - 1
                If Lines(lngIndex).Length > 7 Then

                    Lines(lngIndex) = Lines(lngIndex).Substring(1)

                    If Lines(lngIndex).Substring(0, 6).ToUpper = "TTITLE" Then
                        ' Titles are stored by the number in the key; a title continued over
                        ' several lines with the same key is joined. A number past the tracks
                        ' overflows the array and returns -3.
                        Dim lngTrack As Integer = CInt(Lines(lngIndex).Substring(6, Lines(lngIndex).IndexOf("=") - 6))
                        p_CDInfo.TrackTitles(lngTrack) = p_CDInfo.TrackTitles(lngTrack) & Lines(lngIndex).Substring(Lines(lngIndex).IndexOf("=") + 1)
                        lngCounter = lngCounter + 1
                    ElseIf Lines(lngIndex).Substring(0, 6).ToUpper = "DTITLE" Then
                        Dim DTitleValue As String = Lines(lngIndex).Substring(Lines(lngIndex).IndexOf("=") + 1)
                        ' "DTITLE=Artist / Album" splits at the first " / " into artist "Artist"
                        ' and title "Album". A later DTITLE line replaces the earlier one rather
                        ' than joining it.
                        If DTitleValue.IndexOf(" / ") >= 0 Then
                            p_CDInfo.DiscAuther = DTitleValue.Substring(0, DTitleValue.IndexOf(" / "))
                            p_CDInfo.DiscTitle = DTitleValue.Substring(DTitleValue.IndexOf(" / ") + 3)
                        Else
                            p_CDInfo.DiscAuther = ""
                            p_CDInfo.DiscTitle = DTitleValue
                        End If

                    End If
                End If
            Next

            ' Set only after parsing succeeds; on -3, fields parsed before the failure remain in
            ' CDInfo.
            p_CDInfo.Category = p_CDInfo.QueryLists(index).Split(" ").GetValue(0)

        Catch
            Return -3
        End Try


        Return 0
    End Function

#End Region

#Region " CDDBから切断"

    Public Sub ConnectionClose()
        ' Without an open stream nothing is sent and no status is raised, so repeated calls are
        ' harmless once the fields below are cleared.
        If p_Stream Is Nothing Then Exit Sub
        Dim strData As String

        RaiseEvent ChangeStatus("closing...")
        Try
            ' Errors while saying goodbye are ignored so that the socket is still closed.
            SendStringData("quit" & CrLf)
            strData = ReceiveDataToString()
        Catch
        End Try

        Try
            p_Stream.Close()
            p_Tcp.Close()
            p_Stream = Nothing : p_Tcp = Nothing
        Catch
        End Try


        ' CDDBDialog closes its form when it receives this status.
        RaiseEvent ChangeStatus("quit")
    End Sub

#End Region

End Class
