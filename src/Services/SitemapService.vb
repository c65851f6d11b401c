Imports System.IO
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Xml.Linq

Namespace Services

    ''' <summary>
    ''' 対象URL一覧の整理・URLの検証・保存ファイル名の決定・サイトマップ（XML）からのURL取得。
    ''' </summary>
    Public NotInheritable Class SitemapService

        ''' <summary>
        ''' This limit is applied to each request through a linked token in ReadSitemapTextAsync,
        ''' which is why the shared client's own Timeout is switched off.
        ''' </summary>
        Private Const RequestTimeoutSeconds As Integer = 30
        ''' <summary>
        ''' Every call shares this one client. With its Timeout infinite, only the caller's token
        ''' and the per-request timer can end a request.
        ''' </summary>
        Private Shared ReadOnly Http As New HttpClient() With {.Timeout = Timeout.InfiniteTimeSpan}

        Private Sub New()
        End Sub

        ''' <summary>有効な URL 行だけを前後の空白を除いて返す（重複は最初の 1 件のみ、順序は保持）。</summary>
        Public Shared Function ParseUrlLines(text As String) As List(Of String)
            Dim result As New List(Of String)()
            Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
            ' Splitting on CRLF, LF and CR together accepts mixed line endings, RemoveEmptyEntries
            ' skips blank lines, and Nothing gives an empty list.
            For Each line In If(text, String.Empty).Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
                Dim normalized As String = String.Empty
                If TryNormalizeUrl(line, normalized) AndAlso seen.Add(normalized) Then
                    result.Add(normalized)
                End If
            Next
            Return result
        End Function

        ''' <summary>http / https の絶対 URL なら前後の空白を除いた値を返す。</summary>
        Public Shared Function TryNormalizeUrl(input As String, ByRef normalized As String) As Boolean
            ' Cleared first, so a False result always leaves normalized empty.
            normalized = String.Empty
            Dim trimmed = If(input, String.Empty).Trim()
            Dim uri As Uri = Nothing
            ' UriKind.Absolute rejects relative input such as "/about".
            If trimmed.Length = 0 OrElse Not Uri.TryCreate(trimmed, UriKind.Absolute, uri) Then Return False
            If uri.Scheme <> Uri.UriSchemeHttp AndAlso uri.Scheme <> Uri.UriSchemeHttps Then Return False
            If String.IsNullOrEmpty(uri.Host) Then Return False
            ' The trimmed input is returned rather than uri.AbsoluteUri, so casing, escaping and
            ' trailing slashes stay as typed.
            normalized = trimmed
            Return True
        End Function

        ''' <summary>
        ''' 同じページ・同じ画面幅なら毎回同じになるファイル名（例: pc_example.com_about_1a2b3c4d.png）。
        ''' 先頭の「デバイスコード_」から画面幅を読み戻せる。
        ''' </summary>
        Public Shared Function BuildDeterministicFileName(url As String, deviceCode As String, extension As String) As String
            Dim source = If(url, String.Empty).Trim()
            Dim readable = source
            Dim uri As Uri = Nothing
            If Uri.TryCreate(source, UriKind.Absolute, uri) Then
                readable = uri.Authority & uri.AbsolutePath & uri.Query
            End If

            Dim sb As New StringBuilder()
            Dim invalid = Path.GetInvalidFileNameChars()
            For Each ch In readable
                ' Letters, digits, "-" and "." are kept. Each run of other characters becomes one
                ' "_", and none is added while sb is still empty. For example,
                ' "example.com/about?x=1" gives "example.com_about_x_1".
                If Char.IsLetterOrDigit(ch) OrElse ch = "-"c OrElse ch = "."c Then
                    If Array.IndexOf(invalid, ch) < 0 Then sb.Append(ch) Else sb.Append("_"c)
                ElseIf sb.Length > 0 AndAlso sb(sb.Length - 1) <> "_"c Then
                    sb.Append("_"c)
                End If
            Next
            ' Trimming "_" and "." from both ends and cutting at 80 characters bounds the readable
            ' part. The hash below still comes from the whole trimmed URL, not from the cut body.
            Dim body = sb.ToString().Trim("_"c, "."c)
            If body.Length > 80 Then body = body.Substring(0, 80).TrimEnd("_"c, "."c)

            Dim hash As String
            Using sha As SHA1 = SHA1.Create()
                Dim bytes = sha.ComputeHash(Encoding.UTF8.GetBytes(source))
                ' Only the first 4 digest bytes are used, giving 8 lowercase hex characters once
                ' BitConverter's dashes are removed.
                hash = BitConverter.ToString(bytes, 0, 4).Replace("-", String.Empty).ToLowerInvariant()
            End Using

            Dim ext = If(extension, String.Empty).Trim()
            ' A missing leading dot is added, so "png" and ".png" give the same name. An empty
            ' extension adds nothing.
            If ext.Length > 0 AndAlso Not ext.StartsWith(".") Then ext = "." & ext
            Dim code = If(deviceCode, String.Empty).Trim().ToLowerInvariant()
            Return $"{code}_{If(body.Length = 0, "page", body)}_{hash}{ext}"
        End Function

        ''' <summary>
        ''' サイトマップ（http / https / file）からページ URL を取得する。サイトマップインデックスは
        ''' maxDepth 段まで辿り、読めなかった子サイトマップは failures に記録して続行する。
        ''' 最上位のサイトマップが読めないときは例外を投げる。返す URL は maxUrls 件まで。
        ''' </summary>
        Public Shared Async Function LoadUrlsFromSitemapAsync(input As String,
                                                             cancellationToken As CancellationToken,
                                                             maxDepth As Integer,
                                                             maxUrls As Integer,
                                                             failures As List(Of String)) As Task(Of List(Of String))
            Dim urls As New List(Of String)()
            Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
            ' visited ignores case and is shared by the whole walk, so index files that point at
            ' each other are each read once.
            Dim visited As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            ' The root call is not wrapped in a Try, so any failure reading or parsing the top
            ' sitemap reaches the caller.
            Await LoadRecursiveAsync(If(input, String.Empty).Trim(), 0, maxDepth, maxUrls, urls, seen, visited, failures, cancellationToken)
            Return urls
        End Function

        Private Shared Async Function LoadRecursiveAsync(location As String, depth As Integer, maxDepth As Integer, maxUrls As Integer,
                                                         urls As List(Of String), seen As HashSet(Of String), visited As HashSet(Of String),
                                                         failures As List(Of String), cancellationToken As CancellationToken) As Task
            cancellationToken.ThrowIfCancellationRequested()
            ' A location is marked before it is read, so one that failed is not tried again
            ' either.
            If Not visited.Add(location) Then Return

            Dim xml = Await ReadSitemapTextAsync(location, cancellationToken)
            Dim parsed = ParseSitemapXml(xml)

            For Each pageUrl In parsed.PageUrls
                ' The cap is checked before each URL, so the list stops at exactly maxUrls. With
                ' maxUrls of 0 or less, nothing is added.
                If urls.Count >= maxUrls Then Return
                Dim normalized As String = String.Empty
                If TryNormalizeUrl(pageUrl, normalized) AndAlso seen.Add(normalized) Then
                    urls.Add(normalized)
                End If
            Next

            ' Child sitemaps are walked after this sitemap's own pages, depth first and in
            ' document order.
            For Each childUrl In parsed.ChildSitemapUrls
                If urls.Count >= maxUrls Then Return
                ' With maxDepth 1, the root's children are read, but their children are recorded
                ' as failures without being fetched. With maxDepth 0, every child is recorded.
                If depth + 1 > maxDepth Then
                    failures?.Add(childUrl)
                    Continue For
                End If
                Try
                    Await LoadRecursiveAsync(childUrl, depth + 1, maxDepth, maxUrls, urls, seen, visited, failures, cancellationToken)
                Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
                    Throw
                Catch ex As Exception
                    failures?.Add(childUrl)
                End Try
            Next
        End Function

        Private Shared Async Function ReadSitemapTextAsync(location As String, cancellationToken As CancellationToken) As Task(Of String)
            Dim uri As Uri = Nothing
            ' Only http and https go over the network. Everything else goes to the file branch
            ' below.
            If Uri.TryCreate(location, UriKind.Absolute, uri) AndAlso (uri.Scheme = Uri.UriSchemeHttp OrElse uri.Scheme = Uri.UriSchemeHttps) Then
                Using timeoutCts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                    timeoutCts.CancelAfter(TimeSpan.FromSeconds(RequestTimeoutSeconds))
                    Try
                        ' GetAsync buffers the whole body by default, so the timer also covers the
                        ' download that ReadAsStringAsync then reads.
                        Using response = Await Http.GetAsync(uri, timeoutCts.Token)
                            If Not response.IsSuccessStatusCode Then
                                Throw New HttpRequestException($"HTTP {CInt(response.StatusCode)} ({response.ReasonPhrase}): {location}")
                            End If
                            Return Await response.Content.ReadAsStringAsync()
                        End Using
                    Catch ex As OperationCanceledException When Not cancellationToken.IsCancellationRequested
                        Throw New TimeoutException($"サイトマップの取得がタイムアウトしました: {location}", ex)
                    End Try
                End Using
            End If

            ' A file URI is read from its local path. Any other input is passed to StreamReader
            ' unchanged as a path.
            Dim localPath = If(uri IsNot Nothing AndAlso uri.IsFile, uri.LocalPath, location)
            ' UTF-8 is the default, but the True flag lets a byte order mark choose the encoding.
            Using reader As New StreamReader(localPath, Encoding.UTF8, True)
                Return Await reader.ReadToEndAsync()
            End Using
        End Function

        ''' <summary>urlset の loc をページ URL に、sitemapindex の loc を子サイトマップに振り分ける。</summary>
        Private Shared Function ParseSitemapXml(xml As String) As SitemapParseResult
            Dim result As New SitemapParseResult()
            ' XDocument.Parse throws on malformed XML, which the parent walk records as a failure
            ' for that child.
            Dim root = XDocument.Parse(xml).Root
            Dim isIndex = String.Equals(root.Name.LocalName, "sitemapindex", StringComparison.OrdinalIgnoreCase)
            ' Matching on LocalName ignores the sitemap namespace. Every loc element at any depth
            ' is taken, not only direct children.
            For Each locElement In root.Descendants().Where(Function(e) e.Name.LocalName = "loc")
                Dim value = locElement.Value.Trim()
                If value.Length = 0 Then Continue For
                ' Any root other than sitemapindex, urlset or not, sends its loc values to
                ' PageUrls.
                If isIndex Then result.ChildSitemapUrls.Add(value) Else result.PageUrls.Add(value)
            Next
            Return result
        End Function

    End Class

End Namespace
