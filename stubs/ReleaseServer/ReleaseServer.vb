' Stand-in for the release server that SoftwareUpdate asks for a product's release file. It serves
' the files of one folder over HTTP on loopback (127.0.0.1) only: a request's last path segment
' names the file, so http://127.0.0.1:<port>/releases/DataDumpDevices.txt gives
' <folder>/DataDumpDevices.txt, and a missing file gives 404.
' Usage: mono ReleaseServer.exe <port> <folder>
Imports System.IO
Imports System.Net

Module ReleaseServer

    Function Main(args As String()) As Integer
        If args.Length <> 2 Then
            Console.Error.WriteLine("Usage: ReleaseServer <port> <folder>")
            Return 2
        End If

        Dim folder = Path.GetFullPath(args(1))
        Dim listener As New HttpListener()
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", Integer.Parse(args(0))))
        listener.Start()
        Console.WriteLine("Serving {0} on {1}", folder, listener.Prefixes.First())

        Do
            Dim context = listener.GetContext()
            Dim file = Path.Combine(folder, Path.GetFileName(context.Request.Url.AbsolutePath))
            Using response = context.Response
                ' Each request gets its own connection: Mono fails a second request on a kept one.
                response.KeepAlive = False
                If context.Request.HttpMethod = "GET" AndAlso IO.File.Exists(file) Then
                    Dim body = IO.File.ReadAllBytes(file)
                    response.ContentLength64 = body.Length
                    response.OutputStream.Write(body, 0, body.Length)
                Else
                    response.StatusCode = 404
                End If
            End Using
        Loop
    End Function

End Module
