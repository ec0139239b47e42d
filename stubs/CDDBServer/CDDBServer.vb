' A stand-in for a CDDB server (no outside server can be reached here): it speaks the part of the
' CDDB protocol (level 1) that the program's CD dialog uses - the banner, "cddb hello",
' "cddb query" (200 one match, 211 several, 202 none), "cddb read" (210, the entry, ".") and
' "quit" - on this machine only (127.0.0.1). Discs are looked up by ID in a folder of xmcd entries
' laid out as <folder>/<category>/<disc id>, the same ID in several categories making several
' matches.
' Usage: mono CDDBServer.exe <entries folder> [port, default 8880]

Public Module CDDBServer
    Private Root As String
    Private Const CrLf As String = vbCr & vbLf

    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 OrElse Not Directory.Exists(args(0)) Then
            Console.Error.WriteLine("usage: CDDBServer.exe <folder of xmcd entries: category/discid> [port]")
            Return 2
        End If
        Root = args(0)
        Dim port As Integer = If(args.Length > 1, CInt(args(1)), 8880)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("CDDB server on 127.0.0.1:" & port & " answering from " & Root)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Serve(client))
            t.IsBackground = True
            t.Start()
        Loop
    End Function

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.UTF8)
            Send(stream, "201 localhost CDDBP server v1.0 ready at " & DateTime.Now.ToString("ddd MMM dd HH:mm:ss yyyy") & CrLf)
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Dim f() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim cmd As String = If(f.Length > 1, (f(0) & " " & f(1)).ToLower(), If(f.Length = 1, f(0).ToLower(), ""))
                If cmd = "quit" Then
                    Send(stream, "230 localhost Closing connection.  Goodbye." & CrLf)
                    Exit Do
                ElseIf cmd = "cddb hello" AndAlso f.Length = 6 Then
                    Send(stream, "200 Hello and welcome " & f(2) & "@" & f(3) & " running " & f(4) & " " & f(5) & "." & CrLf)
                ElseIf cmd = "cddb query" AndAlso f.Length > 3 Then
                    ' Queries and reads are answered whether or not "cddb hello" came first, and a
                    ' query looks only at the disc ID; a CDDB server refuses them before the
                    ' handshake with 409.
                    Send(stream, Query(f(2)))
                ElseIf cmd = "cddb read" AndAlso f.Length = 4 Then
                    Send(stream, Read(f(2), f(3)))
                Else
                    ' Other CDDB commands, such as "proto", "sites" or "stat", get 500 here, while
                    ' a CDDB server answers them.
                    Send(stream, "500 Command syntax error." & CrLf)
                End If
            Loop
        End Using
    End Sub

    Private Sub Send(ByVal stream As NetworkStream, ByVal text As String)
        Dim b() As Byte = Encoding.UTF8.GetBytes(text)
        stream.Write(b, 0, b.Length)
    End Sub

    ' The entries whose file name is the disc ID (compared as a hex number), as "category file".
    Private Function Find(ByVal discId As String, Optional ByVal category As String = Nothing) As List(Of String())
        Dim found As New List(Of String())
        Dim id As UInteger
        If Not UInteger.TryParse(discId, Globalization.NumberStyles.HexNumber, Nothing, id) Then Return found
        For Each dir As String In Directory.GetDirectories(Root).OrderBy(Function(d) d)
            Dim categ As String = Path.GetFileName(dir)
            If category IsNot Nothing AndAlso String.Compare(categ, category, True) <> 0 Then Continue For
            For Each file As String In Directory.GetFiles(dir)
                Dim n As UInteger
                If UInteger.TryParse(Path.GetFileName(file), Globalization.NumberStyles.HexNumber, Nothing, n) AndAlso n = id Then
                    found.Add(New String() {categ, file})
                End If
            Next
        Next
        Return found
    End Function

    Private Function Query(ByVal discId As String) As String
        Dim found As List(Of String()) = Find(discId)
        If found.Count = 0 Then Return "202 No match for disc ID " & discId & "." & CrLf
        Dim lines As New List(Of String)
        For Each e As String() In found
            Dim title As String = ""
            For Each l As String In File.ReadAllLines(e(1))
                If l.StartsWith("DTITLE=") Then title &= l.Substring(7)
            Next
            lines.Add(e(0) & " " & Path.GetFileName(e(1)) & " " & title)
        Next
        If lines.Count = 1 Then Return "200 " & lines(0) & CrLf
        Return "211 Found inexact matches, list follows (until terminating `.')" & CrLf & String.Join(CrLf, lines) & CrLf & "." & CrLf
    End Function

    Private Function Read(ByVal category As String, ByVal discId As String) As String
        Dim found As List(Of String()) = Find(discId, category)
        If found.Count = 0 Then Return "401 " & category & " " & discId & " No such CD entry in database." & CrLf
        Dim sb As New StringBuilder("210 " & found(0)(0) & " " & Path.GetFileName(found(0)(1)) & " CD database entry follows (until terminating `.')" & CrLf)
        For Each l As String In File.ReadAllLines(found(0)(1))
            sb.Append(If(l.StartsWith("."), "." & l, l)).Append(CrLf)
        Next
        Return sb.Append(".").Append(CrLf).ToString()
    End Function
End Module
