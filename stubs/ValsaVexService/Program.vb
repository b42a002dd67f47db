' Stand-in for the ValsaVex file service, which cannot be had here.
' Serves waiting files to the program's FileUtility over HTTP on 127.0.0.1:
'   GET /<folder>                                      -> 200, body = oldest file in <root>/<folder>/,
'                                                         header Filename = its name; 204 when none waits
'   GET /<folder>?doDelete=true&deleteFileName=<name>  -> deletes <root>/<folder>/<name>, 200 (404 if absent)
' Every request must carry the headers username and password given at start, else 401.
' Usage: mono ValsaVexService.exe <port> <files root folder> <username> <password>
' Prints one line per request and runs until killed.
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length <> 4 Then
            Console.Error.WriteLine("usage: ValsaVexService.exe <port> <files root folder> <username> <password>")
            Return 2
        End If
        Dim port = Integer.Parse(args(0))
        Dim root = Path.GetFullPath(args(1))
        Dim user = args(2), password = args(3)

        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("ValsaVexService listening on http://127.0.0.1:" & port & "/ serving " & root)
        Do
            Dim ctx = listener.GetContext()
            Dim result As String
            Try
                result = Handle(ctx, root, user, password)
            Catch ex As Exception
                ctx.Response.StatusCode = 500
                result = "500 " & ex.Message
            End Try
            Try
                ctx.Response.Close()
            Catch
            End Try
            Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") & " " & ctx.Request.HttpMethod & " " & ctx.Request.RawUrl & " -> " & result)
        Loop
    End Function

    ''' <summary>Answers one request and returns the status line to print.</summary>
    Private Function Handle(ByVal ctx As HttpListenerContext, ByVal root As String, ByVal user As String, ByVal password As String) As String
        Dim req = ctx.Request, resp = ctx.Response
        If req.Headers("username") <> user OrElse req.Headers("password") <> password Then
            resp.StatusCode = 401
            Return "401 bad username or password"
        End If
        If req.HttpMethod <> "GET" Then
            resp.StatusCode = 405
            Return "405"
        End If

        Dim segments = req.Url.AbsolutePath.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Uri.UnescapeDataString(s)).ToArray()
        If segments.Length = 0 OrElse segments.Any(Function(s) s = "." OrElse s = ".." OrElse s.IndexOfAny(New Char() {"\"c, "/"c}) >= 0) Then
            resp.StatusCode = 404
            Return "404 no such folder"
        End If
        Dim folder = Path.Combine(root, Path.Combine(segments))

        If req.QueryString("doDelete") = "true" Then
            Dim name = req.QueryString("deleteFileName")
            If String.IsNullOrEmpty(name) OrElse Path.GetFileName(name) <> name OrElse name = "." OrElse name = ".." Then
                resp.StatusCode = 400
                Return "400 bad deleteFileName"
            End If
            Dim target = Path.Combine(folder, name)
            If Not File.Exists(target) Then
                resp.StatusCode = 404
                Return "404 no file " & name
            End If
            File.Delete(target)
            resp.StatusCode = 200
            Return "200 deleted " & name
        End If

        Dim waiting As FileInfo = Nothing
        If Directory.Exists(folder) Then
            waiting = New DirectoryInfo(folder).GetFiles().OrderBy(Function(f) f.LastWriteTimeUtc).ThenBy(Function(f) f.Name, StringComparer.Ordinal).FirstOrDefault()
        End If
        If waiting Is Nothing Then
            resp.StatusCode = 204
            Return "204 nothing waiting"
        End If
        Dim body = File.ReadAllBytes(waiting.FullName)
        resp.StatusCode = 200
        resp.ContentType = "application/octet-stream"
        resp.AddHeader("Filename", waiting.Name)
        resp.ContentLength64 = body.Length
        resp.OutputStream.Write(body, 0, body.Length)
        Return "200 " & waiting.Name & " (" & body.Length & " bytes)"
    End Function

End Module
