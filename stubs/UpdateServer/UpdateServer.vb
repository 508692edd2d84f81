' Stand-in for the TalvoLix update server, which can't be had here: serves a folder over HTTP on this machine.
' Usage: mono UpdateServer.exe PORT FOLDER. TalvoLix reaches it through http_proxy=http://127.0.0.1:PORT, so each
' request names the update address in full; the path of it is looked up in FOLDER.
Imports System.IO
Imports System.Net

Module UpdateServer

    Sub Main(ByVal args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Serving " & args(1) & " on port " & args(0))
        Do
            Dim context = listener.GetContext()
            Dim name = Path.Combine(args(1), context.Request.Url.AbsolutePath.TrimStart("/"c))
            If File.Exists(name) Then
                Dim bytes = File.ReadAllBytes(name)
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        Loop
    End Sub

End Module
