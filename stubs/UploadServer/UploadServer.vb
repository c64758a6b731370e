' A stand-in for the upload server that ZalreTo posts its files to, an outside host that can't be had
' here. Started as: UploadServer.exe <prefix> <folder> <id> [<id> ...]. Each POST is read as the
' program sends it (multipart: field "id", file field "files") and answered "upload|<code>:<text>":
' 92 unknown ID, 12 no file part, 11 empty filename, 51 file not saved, 00 saved in <folder>.
Module UploadServer

    Sub Main(ByVal args As String())
        Dim listener As New System.Net.HttpListener()
        listener.Prefixes.Add(args(0))
        listener.Start()
        Directory.CreateDirectory(args(1))
        Console.WriteLine("listening on " & args(0))
        Do
            Dim context = listener.GetContext()
            Dim answer = Encoding.UTF8.GetBytes("upload|" & Receive(context.Request, args(1), args.Skip(2).ToArray()))
            context.Response.OutputStream.Write(answer, 0, answer.Length)
            context.Response.Close()
        Loop
    End Sub

    ' Parses the multipart body and saves its file part; returns "<code>:<text>".
    Private Function Receive(ByVal request As System.Net.HttpListenerRequest, ByVal folder As String, ByVal ids As String()) As String
        Dim latin1 = Encoding.GetEncoding(28591)    ' one char a byte, so the file's bytes survive
        Dim body As String
        Using reader As New StreamReader(request.InputStream, latin1)
            body = reader.ReadToEnd()
        End Using
        Dim boundary = "--" & request.ContentType.Substring(request.ContentType.IndexOf("boundary=") + 9)
        Dim id As String = Nothing, fileName As String = Nothing, content As String = Nothing
        For Each part In body.Split({boundary}, StringSplitOptions.None).Skip(1)
            If part.StartsWith("--") Then Exit For
            ' Lines end in CRLF from Windows, LF from Mono; the part's last line break belongs to
            ' the next delimiter.
            Dim newLine = If(part.StartsWith(vbCrLf), vbCrLf, vbLf)
            Dim headerEnd = part.IndexOf(newLine & newLine)
            Dim headers = Encoding.UTF8.GetString(latin1.GetBytes(part.Substring(0, headerEnd)))
            Dim value = part.Substring(headerEnd + 2 * newLine.Length)
            If value.EndsWith(newLine) Then value = value.Substring(0, value.Length - newLine.Length)
            Dim name = Text.RegularExpressions.Regex.Match(headers, "\bname=""([^""]*)""").Groups(1).Value
            If name = "id" Then
                id = Encoding.UTF8.GetString(latin1.GetBytes(value))
            ElseIf name = "files" Then
                fileName = Text.RegularExpressions.Regex.Match(headers, "filename=""([^""]*)""").Groups(1).Value
                content = value
            End If
        Next

        If Not ids.Contains(id) Then Return "92:ID가 올바르지 않습니다."
        If content Is Nothing Then Return "12:파일없음"
        If fileName = "" Then Return "11:파일이름없음"
        Try
            File.WriteAllBytes(Path.Combine(folder, fileName.Split("/"c, "\"c).Last()), latin1.GetBytes(content))
        Catch ex As Exception
            Return "51:서버에러"
        End Try
        Return "00:성공"
    End Function

End Module
