' Stand-in for DVD Profiler with its HTTPJolie plug-in, the counterpart of src/clsJolie.vb.
' It answers GET /version with its version and GET /select?id=ID by writing "Selected profile ID";
' it selects nothing, as there is no DVD Profiler here.
' Start: dotnet run --project stubs/HttpJolie -- [port]   (port 8080 when none is given)
Imports System.Net
Imports System.Text

Module Program

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, Integer.Parse(args(0)), 8080)
        Dim listener As New HttpListener()
        ' "+" listens on all of this computer's addresses.
        listener.Prefixes.Add($"http://+:{port}/")
        listener.Start()
        Console.WriteLine($"HTTPJolie stand-in listening on port {port}")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim body As String = String.Empty
            Select Case context.Request.Url.AbsolutePath
                Case "/version"
                    body = "1.0"
                Case "/select"
                    Dim id As String = context.Request.QueryString("id")
                    If String.IsNullOrEmpty(id) Then
                        context.Response.StatusCode = 400
                    Else
                        Console.WriteLine($"Selected profile {id}")
                    End If
                Case Else
                    context.Response.StatusCode = 404
            End Select
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

End Module
