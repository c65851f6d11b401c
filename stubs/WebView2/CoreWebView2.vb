' Stand-in for Microsoft.Web.WebView2.Core.CoreWebView2 and its settings, event args and error enum: each call goes to the Chromium page over DevTools.
Imports System.Threading
Imports Newtonsoft.Json.Linq

Namespace Microsoft.Web.WebView2.Core

    ''' <summary>
    ''' These settings are only stored: nothing in CoreWebView2 sends them to the page. In WebView2,
    ''' each one changes how the browser behaves, including script dialogs, dev tools, the status
    ''' bar, the error page and zoom.
    ''' </summary>
    Public Class CoreWebView2Settings
        Public Property AreDefaultScriptDialogsEnabled As Boolean = True
        Public Property AreDevToolsEnabled As Boolean = True
        Public Property IsStatusBarEnabled As Boolean = True
        Public Property IsBuiltInErrorPageEnabled As Boolean = True
        Public Property IsZoomControlEnabled As Boolean = True
    End Class

    ''' <summary>Unknown is what a load without a network error reports.</summary>
    Public Enum CoreWebView2WebErrorStatus
        Unknown
        CertificateCommonNameIsIncorrect
        CertificateExpired
        ClientCertificateContainsErrors
        CertificateRevoked
        CertificateIsInvalid
        ServerUnreachable
        Timeout
        ErrorHttpInvalidServerResponse
        ConnectionAborted
        ConnectionReset
        Disconnected
        CannotConnect
        HostNameNotResolved
        OperationCanceled
        RedirectFailed
        UnexpectedError
        ValidAuthenticationCredentialsRequired
        ValidProxyAuthenticationRequired
    End Enum

    ''' <summary>
    ''' These args lack WebView2's NavigationId, so a handler cannot tell which Navigate call a
    ''' completion belongs to.
    ''' </summary>
    Public Class CoreWebView2NavigationCompletedEventArgs
        Inherits EventArgs
        Public ReadOnly Property IsSuccess As Boolean
        Public ReadOnly Property HttpStatusCode As Integer
        Public ReadOnly Property WebErrorStatus As CoreWebView2WebErrorStatus

        Friend Sub New(isSuccess As Boolean, httpStatusCode As Integer, webErrorStatus As CoreWebView2WebErrorStatus)
            Me.IsSuccess = isSuccess
            Me.HttpStatusCode = httpStatusCode
            Me.WebErrorStatus = webErrorStatus
        End Sub
    End Class

    ''' <summary>
    ''' Holds only Handled, while WebView2's args also carry Uri, NewWindow and IsUserInitiated.
    ''' Setting Handled here closes a page that Chromium has already opened, whereas in WebView2 it
    ''' keeps the window from opening at all.
    ''' </summary>
    Public Class CoreWebView2NewWindowRequestedEventArgs
        Inherits EventArgs
        Public Property Handled As Boolean
    End Class

    Public Class CoreWebView2
        Private ReadOnly _environment As CoreWebView2Environment
        Private ReadOnly _context As SynchronizationContext
        Private _navigationId As Integer

        Public ReadOnly Property Settings As New CoreWebView2Settings()
        Public Event NewWindowRequested As EventHandler(Of CoreWebView2NewWindowRequestedEventArgs)
        Public Event NavigationCompleted As EventHandler(Of CoreWebView2NavigationCompletedEventArgs)

        Friend Sub New(environment As CoreWebView2Environment, context As SynchronizationContext)
            _environment = environment
            _context = context
            AddHandler environment.Connection.EventReceived, AddressOf OnDevToolsEvent
        End Sub

        ''' <summary>Pages that this page opens are offered to NewWindowRequested and closed when Handled.</summary>
        Private Sub OnDevToolsEvent(method As String, parameters As JObject, sessionId As String)
            If method <> "Target.targetCreated" Then Return
            Dim info = parameters("targetInfo")
            If CStr(info("openerId")) <> _environment.TargetId Then Return
            Dim newTargetId = CStr(info("targetId"))
            Post(Sub()
                     Dim e = New CoreWebView2NewWindowRequestedEventArgs()
                     RaiseEvent NewWindowRequested(Me, e)
                     If e.Handled Then
                         Dim closing = _environment.Connection.SendAsync("Target.closeTarget", New JObject From {{"targetId", newTargetId}}, Nothing)
                     End If
                 End Sub)
        End Sub

        Private Sub Post(action As Action)
            If _context Is Nothing Then action() Else _context.Post(Sub(state) action(), Nothing)
        End Sub

        Friend Sub Close()
            RemoveHandler _environment.Connection.EventReceived, AddressOf OnDevToolsEvent
            _environment.Close()
        End Sub

        Public Async Function CallDevToolsProtocolMethodAsync(methodName As String, parametersAsJson As String) As Task(Of String)
            Dim parameters = If(String.IsNullOrWhiteSpace(parametersAsJson), New JObject(), JObject.Parse(parametersAsJson))
            Dim result = Await _environment.Connection.SendAsync(methodName, parameters, _environment.SessionId).ConfigureAwait(False)
            Return result.ToString(Newtonsoft.Json.Formatting.None)
        End Function

        ''' <summary>The script's value as JSON; "null" for undefined, values JSON cannot hold and thrown exceptions.</summary>
        Public Async Function ExecuteScriptAsync(javaScript As String) As Task(Of String)
            Dim result = Await _environment.Connection.SendAsync("Runtime.evaluate",
                New JObject From {{"expression", javaScript}, {"returnByValue", True}, {"awaitPromise", True}},
                _environment.SessionId).ConfigureAwait(False)
            Dim value = result("result")?("value")
            If result("exceptionDetails") IsNot Nothing OrElse value Is Nothing Then Return "null"
            Return value.ToString(Newtonsoft.Json.Formatting.None)
        End Function

        Public Sub Navigate(uri As String)
            Dim running = NavigateAndReportAsync(uri, Interlocked.Increment(_navigationId))
        End Sub

        ''' <summary>Abandons the navigation in progress; it raises no NavigationCompleted.</summary>
        Public Sub [Stop]()
            Interlocked.Increment(_navigationId)
            Dim stopping = _environment.Connection.SendAsync("Page.stopLoading", Nothing, _environment.SessionId)
        End Sub

        ''' <summary>
        ''' Page.navigate answers once the document commits (or with errorText when it fails); the page
        ''' counts as loaded when document.readyState is "complete". Like WebView2, a main document with
        ''' HTTP status 400 or above is reported with IsSuccess False.
        ''' </summary>
        Private Async Function NavigateAndReportAsync(uri As String, navigationId As Integer) As Task
            Dim args As CoreWebView2NavigationCompletedEventArgs
            Try
                Dim navigated = Await _environment.Connection.SendAsync("Page.navigate", New JObject From {{"url", uri}}, _environment.SessionId).ConfigureAwait(False)
                Dim errorText = CStr(navigated("errorText"))
                If Not String.IsNullOrEmpty(errorText) Then
                    args = New CoreWebView2NavigationCompletedEventArgs(False, 0, MapNetError(errorText))
                Else
                    Do While navigationId = _navigationId
                        Try
                            If (Await ExecuteScriptAsync("document.readyState").ConfigureAwait(False)) = """complete""" Then Exit Do
                        Catch ex As InvalidOperationException When ex.Message.Contains("context")
                            ' The old document's context went away during the swap; ask again.
                        End Try
                        Await Task.Delay(100).ConfigureAwait(False)
                    Loop
                    Dim status = CInt(Await ExecuteScriptAsync(
                        "(performance.getEntriesByType('navigation')[0] || {}).responseStatus || 0").ConfigureAwait(False))
                    args = New CoreWebView2NavigationCompletedEventArgs(status < 400, status, CoreWebView2WebErrorStatus.Unknown)
                End If
            Catch ex As Exception
                args = New CoreWebView2NavigationCompletedEventArgs(False, 0, CoreWebView2WebErrorStatus.UnexpectedError)
            End Try
            If navigationId = _navigationId Then Post(Sub() RaiseEvent NavigationCompleted(Me, args))
        End Function

        Private Shared Function MapNetError(errorText As String) As CoreWebView2WebErrorStatus
            Select Case errorText.Replace("net::", "")
                Case "ERR_NAME_NOT_RESOLVED", "ERR_NAME_RESOLUTION_FAILED" : Return CoreWebView2WebErrorStatus.HostNameNotResolved
                Case "ERR_INTERNET_DISCONNECTED", "ERR_NETWORK_CHANGED" : Return CoreWebView2WebErrorStatus.Disconnected
                Case "ERR_ADDRESS_UNREACHABLE" : Return CoreWebView2WebErrorStatus.ServerUnreachable
                Case "ERR_CONNECTION_REFUSED", "ERR_CONNECTION_FAILED" : Return CoreWebView2WebErrorStatus.CannotConnect
                Case "ERR_CONNECTION_RESET" : Return CoreWebView2WebErrorStatus.ConnectionReset
                Case "ERR_CONNECTION_ABORTED", "ERR_CONNECTION_CLOSED", "ERR_EMPTY_RESPONSE" : Return CoreWebView2WebErrorStatus.ConnectionAborted
                Case "ERR_TIMED_OUT", "ERR_CONNECTION_TIMED_OUT" : Return CoreWebView2WebErrorStatus.Timeout
                Case "ERR_CERT_COMMON_NAME_INVALID" : Return CoreWebView2WebErrorStatus.CertificateCommonNameIsIncorrect
                Case "ERR_CERT_DATE_INVALID" : Return CoreWebView2WebErrorStatus.CertificateExpired
                Case "ERR_CERT_REVOKED" : Return CoreWebView2WebErrorStatus.CertificateRevoked
                Case "ERR_BAD_SSL_CLIENT_AUTH_CERT", "ERR_SSL_CLIENT_AUTH_CERT_NEEDED" : Return CoreWebView2WebErrorStatus.ClientCertificateContainsErrors
                Case "ERR_INVALID_RESPONSE", "ERR_INVALID_HTTP_RESPONSE", "ERR_RESPONSE_HEADERS_TRUNCATED" : Return CoreWebView2WebErrorStatus.ErrorHttpInvalidServerResponse
                Case "ERR_ABORTED" : Return CoreWebView2WebErrorStatus.OperationCanceled
                Case "ERR_TOO_MANY_REDIRECTS", "ERR_INVALID_REDIRECT", "ERR_UNSAFE_REDIRECT" : Return CoreWebView2WebErrorStatus.RedirectFailed
                Case "ERR_INVALID_AUTH_CREDENTIALS" : Return CoreWebView2WebErrorStatus.ValidAuthenticationCredentialsRequired
                Case "ERR_PROXY_AUTH_REQUESTED", "ERR_PROXY_AUTH_UNSUPPORTED" : Return CoreWebView2WebErrorStatus.ValidProxyAuthenticationRequired
                Case "ERR_UNEXPECTED" : Return CoreWebView2WebErrorStatus.UnexpectedError
            End Select
            If errorText.Contains("ERR_CERT_") Then Return CoreWebView2WebErrorStatus.CertificateIsInvalid
            Return CoreWebView2WebErrorStatus.Unknown
        End Function
    End Class

End Namespace
