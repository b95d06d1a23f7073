' Stand-in for the demo web server that Start Demo downloads its screens from, which can't be had here.
' Serves each file of the lcd4x3demo folder beside it at /lcd4x3demo/NAME on the port given as its argument;
' any other path gets 404. The program reaches it as its HTTP proxy (http_proxy).
Imports System.IO
Imports System.Net

Module Program
    Sub Main(ByVal args As String())
        Dim folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "lcd4x3demo")
        Dim listener As New HttpListener
        ' Requests come in proxy form for the demo host; a prefix naming 127.0.0.1 would answer them 400.
        listener.Prefixes.Add("http://+:" & args(0) & "/")
        listener.Start()
        Do
            Dim context = listener.GetContext()
            Dim name = Path.GetFileName(context.Request.Url.AbsolutePath)
            Dim file = Path.Combine(folder, name)
            If context.Request.Url.AbsolutePath = "/lcd4x3demo/" & name AndAlso IO.File.Exists(file) Then
                context.Response.Close(IO.File.ReadAllBytes(file), False)
            Else
                context.Response.StatusCode = 404
                context.Response.Close()
            End If
        Loop
    End Sub
End Module
