' Turns exceptions from file and network work into Japanese messages that name the failure, the
' target and a remedy, and provides helpers used around that work. FormatFriendlyMessage unwraps
' an AggregateException and tests a fixed sequence of causes by searching the InnerException
' chain, returning the first message that matches. IsFileInUseException feeds both that sequence
' and the retry helpers. TryEnsureDirectoryWritable probes a folder with a real write and routes
' any failure through FormatFriendlyMessage. Every member is Shared and no state is kept.
Imports System
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports System.Security
Imports System.Threading

Namespace Services

''' <summary>
''' エラーメッセージの定型化ヘルパー（窓口対応）
''' </summary>
Public NotInheritable Class ErrorMessageHelper

    ''' <summary>
    ''' These HResult values are compared with IOException.HResult: the first two mark a file held
    ''' by another process and the last two mark a full disk, as their names state.
    ''' </summary>
    Private Const HResultSharingViolation As Integer = -2147024864
    Private Const HResultLockViolation As Integer = -2147024863
    Private Const HResultDiskFull As Integer = -2147024784
    Private Const HResultHandleDiskFull As Integer = -2147024857

    ''' <summary>
    ''' If the query itself throws, True is returned, so a failed check is never reported as being
    ''' offline.
    ''' </summary>
    Public Shared Function IsNetworkAvailable() As Boolean
        Try
            Return NetworkInterface.GetIsNetworkAvailable()
        Catch
            Return True
        End Try
    End Function

    Public Shared Function RequiresExternalNetwork(url As String) As Boolean
        Dim targetUri As Uri = Nothing
        If Not Uri.TryCreate(url, UriKind.Absolute, targetUri) Then
            Return False
        End If

        If targetUri.IsFile OrElse targetUri.IsLoopback Then
            Return False
        End If

        Dim scheme = targetUri.Scheme.ToLowerInvariant()
        Return scheme = "http" OrElse scheme = "https"
    End Function

    ''' <summary>
    ''' Proves the folder is writable by really creating and deleting a file, and creates the folder
    ''' first when it is absent. On failure friendlyError holds the formatted message and False is
    ''' returned; on success it stays empty.
    ''' </summary>
    Public Shared Function TryEnsureDirectoryWritable(folderPath As String, ByRef friendlyError As String) As Boolean
        friendlyError = String.Empty

        If String.IsNullOrWhiteSpace(folderPath) Then
            friendlyError = "保存先フォルダが指定されていません。"
            Return False
        End If

        Try
            Dim fullPath = Path.GetFullPath(folderPath)
            If Not Directory.Exists(fullPath) Then
                Directory.CreateDirectory(fullPath)
            End If
            ' A GUID in N format gives each probe its own name, so a leftover or concurrent probe
            ' file cannot collide with it.
            Dim tmpPath = Path.Combine(fullPath, ".write_test_" & Guid.NewGuid().ToString("N") & ".tmp")
            File.WriteAllText(tmpPath, "ok")
            File.Delete(tmpPath)
            Return True
        Catch ex As Exception
            friendlyError = FormatFriendlyMessage(ex, "フォルダへの書き込み", folderPath)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks ex and each InnerException below it, so a lock error wrapped in another exception is
    ''' still recognised; only an IOException carrying one of the two lock HResults matches.
    ''' </summary>
    Public Shared Function IsFileInUseException(ex As Exception) As Boolean
        Dim current = ex
        While current IsNot Nothing
            Dim ioEx = TryCast(current, IOException)
            If ioEx IsNot Nothing Then
                Dim hr = ioEx.HResult
                If hr = HResultSharingViolation OrElse hr = HResultLockViolation Then
                    Return True
                End If
            End If
            current = current.InnerException
        End While
        Return False
    End Function

    ''' <summary>
    ''' The filter stops matching once attempt reaches maxRetries, so the last lock error
    ''' propagates. With the defaults the action runs at most three times with 250 ms pauses, and
    ''' any other exception escapes on the first try.
    ''' </summary>
    Public Shared Sub ExecuteWithFileLockRetry(action As Action,
                                                Optional maxRetries As Integer = 2,
                                                Optional delayMs As Integer = 250)
        Dim attempt = 0
        Do
            Try
                action()
                Exit Do
            Catch ex As IOException When IsFileInUseException(ex) AndAlso attempt < maxRetries
                attempt += 1
                Thread.Sleep(delayMs)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Follows the same retry rule as the Sub overload and returns the first successful result of
    ''' func.
    ''' </summary>
    Public Shared Function ExecuteWithFileLockRetry(Of T)(func As Func(Of T),
                                                           Optional maxRetries As Integer = 2,
                                                           Optional delayMs As Integer = 250) As T
        Dim attempt = 0
        Do
            Try
                Return func()
            Catch ex As IOException When IsFileInUseException(ex) AndAlso attempt < maxRetries
                attempt += 1
                Thread.Sleep(delayMs)
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Causes are tested in order and the first match wins: file lock, access denied, path too
    ''' long, not found, disk full, offline, timeout, name resolution, certificate, other network
    ''' errors, then a generic message carrying the exception's own text.
    ''' </summary>
    Public Shared Function FormatFriendlyMessage(ex As Exception,
                                                  operationName As String,
                                                  Optional targetPathOrUrl As String = Nothing) As String
        If ex Is Nothing Then
            Return $"{operationName}中に不明なエラーが発生しました。"
        End If

        ' Only the first leaf of an aggregate is classified; a task failure wrapping two
        ' IOExceptions is reported from the first one alone.
        Dim unwrapped = UnwrapAggregateException(ex)
        Dim pathHint = If(String.IsNullOrWhiteSpace(targetPathOrUrl),
                          String.Empty,
                          Environment.NewLine & $"対象：{targetPathOrUrl}")

        If IsFileInUseException(unwrapped) Then
            Return $"{operationName}に失敗しました。ファイルが他のアプリで使用中です。{pathHint}" & Environment.NewLine &
                   "対処：画像ビューア・ブラウザ・エクスプローラーのプレビューやクラウド同期を一時停止・終了してから再実行してください。"
        End If

        If HasInnerException(Of UnauthorizedAccessException)(unwrapped) _
           OrElse HasInnerException(Of SecurityException)(unwrapped) Then
            Return $"{operationName}の権限が不足しているためアクセスが拒否されました。{pathHint}" & Environment.NewLine &
                   "対処：読み取り専用フォルダやシステム保護領域（Program Files 等）を避け、「ドキュメント」など書き込み可能なフォルダを指定してください。"
        End If

        If HasInnerException(Of PathTooLongException)(unwrapped) Then
            Return $"{operationName}に失敗しました。フォルダまたはファイルパスが長すぎます。{pathHint}" & Environment.NewLine &
                   "対処：より浅い階層（例：C:\Capture）を保存先に指定してください。"
        End If

        If HasInnerException(Of DirectoryNotFoundException)(unwrapped) _
           OrElse HasInnerException(Of FileNotFoundException)(unwrapped) Then
            Return $"{operationName}の対象ファイルまたはフォルダが見つかりませんでした。{pathHint}" & Environment.NewLine &
                   "対処：指定パスが移動・削除・ネットワーク切断されていないか確認してください。"
        End If

        Dim ioEx = FindInnerException(Of IOException)(unwrapped)
        If ioEx IsNot Nothing AndAlso (ioEx.HResult = HResultDiskFull OrElse ioEx.HResult = HResultHandleDiskFull) Then
            Return $"{operationName}に失敗しました。保存先ドライブの空き容量が不足しています。{pathHint}" & Environment.NewLine &
                   "対処：不要なファイルを削除するか、十分な空き容量がある別ドライブを保存先に指定してください。"
        End If

        Dim socketEx = FindInnerException(Of SocketException)(unwrapped)
        Dim webEx = FindInnerException(Of WebException)(unwrapped)
        Dim httpReqEx = FindInnerException(Of HttpRequestException)(unwrapped)
        Dim timeoutEx = FindInnerException(Of TimeoutException)(unwrapped)

        ' The offline message needs both a network-type exception and a negative availability
        ' check, so a socket error on a connected machine falls through to the later, more
        ' specific cases.
        If Not IsNetworkAvailable() Then
            If socketEx IsNot Nothing OrElse webEx IsNot Nothing OrElse httpReqEx IsNot Nothing Then
                Return $"インターネットに接続されていません（オフライン状態です）。{pathHint}" & Environment.NewLine &
                       "対処：Wi-Fi・LANケーブル接続やプロキシ設定を確認してから再実行してください。"
            End If
        End If

        If timeoutEx IsNot Nothing OrElse (webEx IsNot Nothing AndAlso webEx.Status = WebExceptionStatus.Timeout) Then
            Return $"{operationName}がタイムアウトしました。サーバーの応答が遅延しているか、回線が不安定です。{pathHint}" & Environment.NewLine &
                   "対処：通信状況を確認のうえ、しばらく待ってから再試行してください。"
        End If

        If (webEx IsNot Nothing AndAlso webEx.Status = WebExceptionStatus.NameResolutionFailure) _
           OrElse (socketEx IsNot Nothing AndAlso socketEx.SocketErrorCode = SocketError.HostNotFound) Then
            Return $"接続先のドメイン名を解決できませんでした（オフラインまたはURL誤りの可能性があります）。{pathHint}" & Environment.NewLine &
                   "対処：URLのスペルミスやインターネット接続状態を確認してください。"
        End If

        If webEx IsNot Nothing AndAlso webEx.Status = WebExceptionStatus.TrustFailure Then
            Return $"SSL証明書の検証に失敗したため接続できませんでした。{pathHint}" & Environment.NewLine &
                   "対処：対象サイトの証明書有効期限やセキュリティソフトの設定をご確認ください。"
        End If

        If httpReqEx IsNot Nothing OrElse webEx IsNot Nothing OrElse socketEx IsNot Nothing Then
            Return $"通信エラーが発生しました（{operationName}）。{pathHint}" & Environment.NewLine &
                   $"詳細：{unwrapped.Message}" & Environment.NewLine &
                   "対処：インターネット接続・ファイアウォール・URLが正しいか確認してください。"
        End If

        Return $"{operationName}中にエラーが発生しました。{pathHint}" & Environment.NewLine &
               $"詳細：{unwrapped.Message}"
    End Function

    ''' <summary>
    ''' Flatten lifts the contents of nested aggregates up, so element 0 is not an
    ''' AggregateException; an aggregate with no inner exceptions is returned as is.
    ''' </summary>
    Private Shared Function UnwrapAggregateException(ex As Exception) As Exception
        Dim agg = TryCast(ex, AggregateException)
        If agg IsNot Nothing AndAlso agg.InnerExceptions.Count > 0 Then
            Return agg.Flatten().InnerExceptions(0)
        End If
        Return ex
    End Function

    Private Shared Function HasInnerException(Of T As Exception)(ex As Exception) As Boolean
        Return FindInnerException(Of T)(ex) IsNot Nothing
    End Function

    ''' <summary>
    ''' Starting with ex itself, returns the outermost exception of type T or a derived type along
    ''' the InnerException chain, or Nothing when none matches.
    ''' </summary>
    Private Shared Function FindInnerException(Of T As Exception)(ex As Exception) As T
        Dim current = ex
        While current IsNot Nothing
            Dim match = TryCast(current, T)
            If match IsNot Nothing Then Return match
            current = current.InnerException
        End While
        Return Nothing
    End Function


End Class
End Namespace
