' Test helper: a small HTTP server on 127.0.0.1 and a free port that serves the pages a test gives it.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Serves Pages(path) with status 200 (as XML for a .xml path, else HTML); a path starting with "/slow" answers only after
''' 10 s; any other path gets a 404 page.
''' </summary>
Public NotInheritable Class TestWebServer
    Implements IDisposable

    Private ReadOnly _listener As New HttpListener()
    Public ReadOnly Property Pages As New Concurrent.ConcurrentDictionary(Of String, String)()
    Public ReadOnly Property BaseUrl As String

    Public Sub New()
        Dim probe = New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        BaseUrl = $"http://127.0.0.1:{port}"
        _listener.Prefixes.Add(BaseUrl & "/")
        _listener.Start()
        Task.Run(AddressOf AcceptLoopAsync)
    End Sub

    Private Async Function AcceptLoopAsync() As Task
        While _listener.IsListening
            Try
                Dim context = Await _listener.GetContextAsync()
                Dim answering = Task.Run(Function() AnswerAsync(context))
            Catch
                Exit While
            End Try
        End While
    End Function

    Private Async Function AnswerAsync(context As HttpListenerContext) As Task
        Try
            Dim path = context.Request.Url.AbsolutePath
            If path.StartsWith("/slow") Then Await Task.Delay(10000)
            Dim html As String = Nothing
            If Not Pages.TryGetValue(path, html) Then
                context.Response.StatusCode = 404
                html = "<!DOCTYPE html><html><body><h1>404 Not Found</h1></body></html>"
            End If
            Dim body = Encoding.UTF8.GetBytes(html)
            context.Response.ContentType = If(path.EndsWith(".xml"), "application/xml", "text/html; charset=utf-8")
            context.Response.ContentLength64 = body.Length
            Await context.Response.OutputStream.WriteAsync(body, 0, body.Length)
            context.Response.Close()
        Catch
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub
End Class
