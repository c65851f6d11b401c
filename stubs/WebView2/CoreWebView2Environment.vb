' Stand-in for Microsoft.Web.WebView2.Core.CoreWebView2Environment(Options): starts Debian's headless Chromium and talks to it over the DevTools protocol.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net.WebSockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json.Linq

Namespace Microsoft.Web.WebView2.Core

    Public Class CoreWebView2EnvironmentOptions
        Friend ReadOnly AdditionalArguments As String

        ''' <summary>
        ''' Only the extra browser arguments are kept here. The public options class also takes a
        ''' language, a target compatible browser version and other settings, which this stub does
        ''' not have.
        ''' </summary>
        Public Sub New(additionalBrowserArguments As String)
            AdditionalArguments = additionalBrowserArguments
        End Sub
    End Class

    Public Class CoreWebView2Environment
        ' WEBVIEW2_STUB_CHROMIUM may name another Chromium binary; read on each use, as WebView2 looks up the installed runtime on each call.
        Private Shared ReadOnly Property ChromiumPath As String
            Get
                Return If(Environment.GetEnvironmentVariable("WEBVIEW2_STUB_CHROMIUM"), "/usr/bin/chromium")
            End Get
        End Property

        Friend Browser As Process
        Friend Connection As DevToolsConnection
        Friend TargetId As String
        Friend SessionId As String

        Private Sub New()
        End Sub

        ''' <summary>Chromium's version; throws, as WebView2 does, when no browser is installed.</summary>
        Public Shared Function GetAvailableBrowserVersionString() As String
            If Not File.Exists(ChromiumPath) Then Throw New FileNotFoundException("Chromium was not found.", ChromiumPath)
            Dim psi = New ProcessStartInfo(ChromiumPath, "--version") With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
            Using p = Process.Start(psi)
                Dim text = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Dim m = Regex.Match(text, "\d+(\.\d+){3}")
                If Not m.Success Then Throw New InvalidOperationException("Chromium did not report its version: " & text)
                Return m.Value
            End Using
        End Function

        ''' <summary>No loader DLL is used here.</summary>
        Public Shared Sub SetLoaderDllFolderPath(folderPath As String)
        End Sub

        Public Shared Async Function CreateAsync(browserExecutableFolder As String, userDataFolder As String,
                                                 options As CoreWebView2EnvironmentOptions) As Task(Of CoreWebView2Environment)
            ' This stub looks for a file named chromium in the given folder, whereas WebView2
            ' looks there for its own runtime executable, msedgewebview2.exe.
            Dim exe = If(String.IsNullOrEmpty(browserExecutableFolder), ChromiumPath, Path.Combine(browserExecutableFolder, "chromium"))
            ' When no user data folder is given, this stub makes a fresh temp folder on each call,
            ' so no profile carries over between runs. WebView2 instead defaults to a folder
            ' beside the application's executable.
            If String.IsNullOrEmpty(userDataFolder) Then userDataFolder = Path.Combine(Path.GetTempPath(), "webview2-stub-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(userDataFolder)
            Dim portFile = Path.Combine(userDataFolder, "DevToolsActivePort")
            File.Delete(portFile)

            Dim args = "--headless --no-sandbox --disable-gpu --no-first-run --disable-background-networking " &
                       "--disable-component-update --disable-sync --disable-quic --remote-debugging-port=0 " &
                       $"""--user-data-dir={userDataFolder}"" {options?.AdditionalArguments} about:blank"
            Dim env = New CoreWebView2Environment()
            ' Chromium's console chatter (D-Bus warnings and the like) is read and dropped.
            env.Browser = Process.Start(New ProcessStartInfo(exe, args) With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            env.Browser.BeginOutputReadLine()
            env.Browser.BeginErrorReadLine()
            Try
                ' Chromium writes "port\n/devtools/browser/<id>" once it listens.
                Dim lines As String() = Nothing
                Dim deadline = DateTime.UtcNow.AddSeconds(30)
                Do
                    If env.Browser.HasExited Then Throw New InvalidOperationException("Chromium exited at startup.")
                    If DateTime.UtcNow > deadline Then Throw New TimeoutException("Chromium did not open its DevTools port.")
                    Await Task.Delay(100).ConfigureAwait(False)
                    Try
                        If File.Exists(portFile) Then lines = File.ReadAllLines(portFile)
                    Catch ex As IOException
                    End Try
                Loop Until lines IsNot Nothing AndAlso lines.Length >= 2

                env.Connection = Await DevToolsConnection.ConnectAsync($"ws://127.0.0.1:{lines(0).Trim()}{lines(1).Trim()}").ConfigureAwait(False)
                Dim targets = Await env.Connection.SendAsync("Target.getTargets", Nothing, Nothing).ConfigureAwait(False)
                Dim page = targets("targetInfos").FirstOrDefault(Function(t) CStr(t("type")) = "page")
                env.TargetId = If(page IsNot Nothing, CStr(page("targetId")),
                    CStr((Await env.Connection.SendAsync("Target.createTarget", New JObject From {{"url", "about:blank"}}, Nothing).ConfigureAwait(False))("targetId")))
                Dim attached = Await env.Connection.SendAsync("Target.attachToTarget",
                    New JObject From {{"targetId", env.TargetId}, {"flatten", True}}, Nothing).ConfigureAwait(False)
                env.SessionId = CStr(attached("sessionId"))
                ' Reports pop-ups (targets opened by the page) for NewWindowRequested.
                Await env.Connection.SendAsync("Target.setDiscoverTargets", New JObject From {{"discover", True}}, Nothing).ConfigureAwait(False)
                Return env
            Catch
                env.Close()
                Throw
            End Try
        End Function

        ''' <summary>Ends Chromium: Browser.close, then a kill if it is still running. The profile folder is left as it is.</summary>
        Friend Sub Close()
            Try
                If Connection IsNot Nothing Then
                    Connection.SendAsync("Browser.close", Nothing, Nothing).Wait(2000)
                    Connection.Dispose()
                End If
            Catch
            End Try
            Try
                If Browser IsNot Nothing AndAlso Not Browser.WaitForExit(3000) Then Browser.Kill()
            Catch
            End Try
        End Sub
    End Class

    ''' <summary>One WebSocket to the browser endpoint; page commands go through a flattened session id.</summary>
    Friend NotInheritable Class DevToolsConnection
        Implements IDisposable

        Private ReadOnly _socket As New ClientWebSocket()
        Private ReadOnly _sendLock As New SemaphoreSlim(1, 1)
        Private ReadOnly _pending As New ConcurrentDictionary(Of Integer, TaskCompletionSource(Of JObject))()
        Private _nextId As Integer

        ''' <summary>Raised on the receiving thread with the method, params and session id of each event.</summary>
        Public Event EventReceived As Action(Of String, JObject, String)

        Public Shared Async Function ConnectAsync(url As String) As Task(Of DevToolsConnection)
            Dim c = New DevToolsConnection()
            Await c._socket.ConnectAsync(New Uri(url), CancellationToken.None).ConfigureAwait(False)
            Dim receiving = Task.Run(AddressOf c.ReceiveLoopAsync)
            Return c
        End Function

        ''' <summary>Sends a command; returns its result object, or throws with the protocol error.</summary>
        Public Async Function SendAsync(method As String, parameters As JObject, sessionId As String) As Task(Of JObject)
            Dim id = Interlocked.Increment(_nextId)
            Dim tcs = New TaskCompletionSource(Of JObject)(TaskCreationOptions.RunContinuationsAsynchronously)
            _pending(id) = tcs
            Dim message = New JObject From {{"id", id}, {"method", method}, {"params", If(parameters, New JObject())}}
            If sessionId IsNot Nothing Then message("sessionId") = sessionId
            Dim bytes = Encoding.UTF8.GetBytes(message.ToString(Newtonsoft.Json.Formatting.None))
            Await _sendLock.WaitAsync().ConfigureAwait(False)
            Try
                Await _socket.SendAsync(New ArraySegment(Of Byte)(bytes), WebSocketMessageType.Text, True, CancellationToken.None).ConfigureAwait(False)
            Catch ex As Exception
                _pending.TryRemove(id, Nothing)
                Throw New InvalidOperationException("The DevTools connection to Chromium is closed.", ex)
            Finally
                _sendLock.Release()
            End Try
            Return Await tcs.Task.ConfigureAwait(False)
        End Function

        Private Async Function ReceiveLoopAsync() As Task
            Dim buffer = New Byte(65535) {}
            Try
                Using ms = New MemoryStream()
                    Do
                        Dim r = Await _socket.ReceiveAsync(New ArraySegment(Of Byte)(buffer), CancellationToken.None).ConfigureAwait(False)
                        If r.MessageType = WebSocketMessageType.Close Then Exit Do
                        ms.Write(buffer, 0, r.Count)
                        If Not r.EndOfMessage Then Continue Do
                        Dim message = JObject.Parse(Encoding.UTF8.GetString(ms.GetBuffer(), 0, CInt(ms.Length)))
                        ms.SetLength(0)
                        Dim tcs As TaskCompletionSource(Of JObject) = Nothing
                        If message("id") IsNot Nothing Then
                            If _pending.TryRemove(CInt(message("id")), tcs) Then
                                Dim err = message("error")
                                If err IsNot Nothing Then
                                    tcs.TrySetException(New InvalidOperationException($"{CStr(err("message"))} ({CStr(err("code"))})"))
                                Else
                                    tcs.TrySetResult(CType(message("result"), JObject))
                                End If
                            End If
                        Else
                            RaiseEvent EventReceived(CStr(message("method")), CType(message("params"), JObject), CStr(message("sessionId")))
                        End If
                    Loop
                End Using
            Catch
            End Try
            For Each id In _pending.Keys
                Dim tcs As TaskCompletionSource(Of JObject) = Nothing
                If _pending.TryRemove(id, tcs) Then tcs.TrySetException(New InvalidOperationException("The DevTools connection to Chromium is closed."))
            Next
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _socket.Abort()
            _socket.Dispose()
        End Sub
    End Class

End Namespace
