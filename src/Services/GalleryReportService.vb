' Builds one self-contained HTML report, gallery.html, of completed screenshot tasks, grouped by
' URL, and writes it into the output folder. GenerateGalleryHtml keeps only completed tasks whose
' output image exists, groups them by URL, and sorts the groups by their largest diff rate. It
' then streams header, toolbar, cards, lightbox, footer, styles and script into one StringBuilder,
' and writes the file once at the end. The helper functions build badge markup and turn image
' paths into links relative to the output folder, copying baselines that sit outside that folder
' into baseline_ref. The embedded script relies on the data-* attributes and CSS classes emitted
' here for filtering, mode switching and the lightbox.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports PageCaptureDiffChecker.Models

Namespace Services

    ''' <summary>
    ''' PC・タブレット・スマホの撮影結果を URL ごとにまとめた
    ''' 単一 HTML ギャラリー(gallery.html)を生成する。
    ''' </summary>
    Public NotInheritable Class GalleryReportService

        Private Const SiriusUrl As String = "https://product.example/"

        ''' <summary>
        ''' Per-URL summary computed once in GenerateGalleryHtml and read by the sort, the card
        ''' attributes and BuildGroupBadgeHtml.
        ''' </summary>
        Private NotInheritable Class UrlGalleryGroup
            Public Property Url As String = String.Empty
            Public Property Items As New List(Of CaptureTask)()
            ''' <summary>
            ''' Largest DiffRatePercent among the group's shots, or -1 when no shot has a rate;
            ''' BuildGroupBadgeHtml treats any negative value as "no baseline comparison".
            ''' </summary>
            Public Property MaxDiffRate As Double
            ''' <summary>
            ''' True when any shot in the group has a positive DiffPixelCount, whether or not it has
            ''' a baseline; feeds data-has-diff for the "diff only" filter.
            ''' </summary>
            Public Property HasDiff As Boolean
            ''' <summary>
            ''' True when any shot's Severity is Major; feeds data-has-major and picks the danger
            ''' badge ahead of every other badge.
            ''' </summary>
            Public Property HasMajorDiff As Boolean
        End Class

        ''' <summary>
        ''' Returns the full path of the written gallery.html. Throws InvalidOperationException when
        ''' the folder is not writable, when nothing is printable, or when the save fails. Throws
        ''' OperationCanceledException if the token fires while shots are rendered; in that case
        ''' nothing is written.
        ''' </summary>
        Public Shared Function GenerateGalleryHtml(tasks As IEnumerable(Of CaptureTask),
                                                   outputFolder As String,
                                                   Optional reportTitle As String = "納品確認用スクリーンショット一覧ギャラリー",
                                                   Optional cancellationToken As CancellationToken = Nothing) As String
            ' The helper fills outputError with a message on failure, and that message becomes the
            ' exception text.
            Dim outputError As String = String.Empty
            If Not ErrorMessageHelper.TryEnsureDirectoryWritable(outputFolder, outputError) Then
                Throw New InvalidOperationException(outputError)
            End If

            ' A null tasks argument is treated as empty. Tasks that are not Completed, have a
            ' blank path, or whose image file is missing are dropped here. Every later count and
            ' link therefore refers only to images that exist on disk.
            Dim taskList = If(tasks, Enumerable.Empty(Of CaptureTask)()).
                Where(Function(t) t.Status = CaptureTaskStatus.Completed AndAlso
                      Not String.IsNullOrWhiteSpace(t.OutputImagePath) AndAlso
                      File.Exists(t.OutputImagePath)).
                ToList()
            ' Nothing is written when no task survives the filter, so any previous gallery.html in
            ' the folder is left untouched.
            If taskList.Count = 0 Then
                Throw New InvalidOperationException("ギャラリーに出力できる撮影済み画像がありません。")
            End If

            ' URLs are grouped with ordinal, case-sensitive comparison, so two URLs that differ
            ' only in letter case produce two separate cards.
            Dim grouped = taskList.
                GroupBy(Function(t) t.Url, StringComparer.Ordinal).
                Select(Function(g)
                           ' Shots are ordered pc, tb, sp, then any other code. OrderBy is stable,
                           ' so shots with equal rank keep their input order.
                           Dim items = g.OrderBy(Function(x) GetDeviceOrder(x.DeviceCode)).ToList()
                           ' DefaultIfEmpty(-1.0) keeps Max from throwing on an empty sequence. A
                           ' group with no rated shot gets -1, which also sorts it after every
                           ' group that has a rate, including 0.
                           Dim maxDiff As Double = items.Where(Function(x) x.DiffRatePercent.HasValue).
                                                       Select(Function(x) x.DiffRatePercent.Value) _
                                                      .DefaultIfEmpty(-1.0R).Max()
                           Return New UrlGalleryGroup() With {
                               .Url = g.Key,
                               .Items = items,
                               .MaxDiffRate = maxDiff,
                               .HasDiff = items.Any(Function(x) x.DiffPixelCount > 0),
                               .HasMajorDiff = items.Any(Function(x) x.Severity = DiffSeverity.Major)
                           }
                       End Function).
                OrderByDescending(Function(x) x.MaxDiffRate).
                ThenBy(Function(x) x.Url, StringComparer.OrdinalIgnoreCase).
                ToList()

            Dim totalUrls As Integer = grouped.Count
            Dim totalShots As Integer = taskList.Count
            ' The header's diff count also requires HasBaseline, while a group's HasDiff looks
            ' only at DiffPixelCount. The KPI and the "diff only" filter can therefore count
            ' different shots.
            Dim diffCount As Integer = taskList.AsEnumerable().Count(Function(t) t.HasBaseline AndAlso t.DiffPixelCount > 0)
            Dim majorCount As Integer = taskList.AsEnumerable().Count(Function(t) t.Severity = DiffSeverity.Major)
            ' Local time. In a .NET custom format, "/" and ":" are replaced by the current
            ' culture's date and time separators.
            Dim generatedAt As String = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")

            ' Only created on disk when some baseline lies outside the output folder and must be
            ' copied in (see EnsureLocalRelativeBaselinePath).
            Dim baselineRefDir = Path.Combine(outputFolder, "baseline_ref")
            ' 32K characters is only the starting capacity; the builder grows as cards are
            ' appended.
            Dim sb As New StringBuilder(1024 * 32)

            sb.AppendLine("<!DOCTYPE html>")
            sb.AppendLine("<html lang=""ja"">")
            sb.AppendLine("<head>")
            sb.AppendLine("  <meta charset=""utf-8"">")
            sb.AppendLine("  <meta name=""viewport"" content=""width=device-width, initial-scale=1.0"">")
            ' The report title is HTML-encoded in both <title> and <h1>, so callers may pass
            ' arbitrary text.
            sb.AppendFormat("  <title>{0}</title>", WebUtility.HtmlEncode(reportTitle)).AppendLine()
            sb.AppendLine("  <style>")
            AppendStyles(sb)
            sb.AppendLine("  </style>")
            sb.AppendLine("</head>")
            sb.AppendLine("<body>")

            sb.AppendLine("  <header class=""page-header"">")
            sb.AppendLine("    <div class=""header-inner"">")
            sb.AppendLine("      <div>")
            sb.AppendFormat("        <h1>{0}</h1>", WebUtility.HtmlEncode(reportTitle)).AppendLine()
            sb.AppendFormat("        <p class=""meta"">生成日時：{0} / PC・タブレット・スマホ並列確認レポート</p>", WebUtility.HtmlEncode(generatedAt)).AppendLine()
            sb.AppendLine("      </div>")
            sb.AppendLine("      <div class=""kpi-row"">")
            sb.AppendFormat("        <div class=""kpi""><span class=""kpi-label"">対象URL</span><span class=""kpi-val"">{0}</span></div>", totalUrls).AppendLine()
            sb.AppendFormat("        <div class=""kpi""><span class=""kpi-label"">総撮影枚数</span><span class=""kpi-val"">{0}</span></div>", totalShots).AppendLine()
            sb.AppendFormat("        <div class=""kpi kpi-warn""><span class=""kpi-label"">差分あり</span><span class=""kpi-val"">{0}</span></div>", diffCount).AppendLine()
            sb.AppendFormat("        <div class=""kpi kpi-danger""><span class=""kpi-label"">要確認(1%以上)</span><span class=""kpi-val"">{0}</span></div>", majorCount).AppendLine()
            sb.AppendLine("      </div>")
            sb.AppendLine("    </div>")
            sb.AppendLine("  </header>")

            ' The data-filter and data-mode values on these buttons are the exact strings that
            ' AppendScript compares against: all/diff/major, and after/before/diff.
            sb.AppendLine("  <div class=""toolbar"">")
            sb.AppendLine("    <div class=""toolbar-inner"">")
            sb.AppendLine("      <input type=""search"" id=""searchInput"" class=""search-box"" placeholder=""URLで絞り込み..."">")
            sb.AppendLine("      <div class=""btn-group"" role=""group"">")
            sb.AppendLine("        <button type=""button"" class=""filter-btn active"" data-filter=""all"">すべて表示</button>")
            sb.AppendLine("        <button type=""button"" class=""filter-btn"" data-filter=""diff"">差分ありのみ</button>")
            sb.AppendLine("        <button type=""button"" class=""filter-btn"" data-filter=""major"">要確認のみ</button>")
            sb.AppendLine("      </div>")
            sb.AppendLine("      <div class=""btn-group"" role=""group"">")
            sb.AppendLine("        <span class=""toolbar-label"">一括表示切替:</span>")
            sb.AppendLine("        <button type=""button"" class=""global-mode-btn active"" data-mode=""after"">更新後</button>")
            sb.AppendLine("        <button type=""button"" class=""global-mode-btn"" data-mode=""before"">更新前</button>")
            sb.AppendLine("        <button type=""button"" class=""global-mode-btn"" data-mode=""diff"">差分ハイライト</button>")
            sb.AppendLine("      </div>")
            sb.AppendLine("    </div>")
            sb.AppendLine("  </div>")

            sb.AppendLine("  <main class=""container"" id=""galleryRoot"">")

            ' 1-based display number in sorted order, so #1 is the URL with the largest diff rate.
            Dim urlNumber As Integer = 0
            For Each grp As UrlGalleryGroup In grouped
                urlNumber += 1
                Dim encodedUrl = WebUtility.HtmlEncode(grp.Url)
                Dim hasDiffAttr = If(grp.HasDiff, "1", "0")
                Dim hasMajorAttr = If(grp.HasMajorDiff, "1", "0")
                Dim groupBadges As String = BuildGroupBadgeHtml(grp)

                ' data-url holds the lowercased URL, so the script's lowercased search text
                ' matches regardless of case. HtmlEncode protects the attribute, and getAttribute
                ' returns the decoded text.
                sb.AppendFormat("    <section class=""url-card"" data-url=""{0}"" data-has-diff=""{1}"" data-has-major=""{2}"">",
                                WebUtility.HtmlEncode(grp.Url.ToLowerInvariant()),
                                hasDiffAttr, hasMajorAttr).AppendLine()

                sb.AppendLine("      <div class=""url-card-header"">")
                ' The same encoded URL fills {1} twice, once as the link target and once as the
                ' visible text.
                sb.AppendFormat("        <div class=""url-title""><span class=""url-no"">#{0}</span><a href=""{1}"" target=""_blank"" rel=""noopener noreferrer"">{1}</a></div>",
                                urlNumber, encodedUrl).AppendLine()
                sb.AppendFormat("        <div>{0}</div>", groupBadges).AppendLine()
                sb.AppendLine("      </div>")

                sb.AppendLine("      <div class=""devices-grid"">")

                For Each shot As CaptureTask In grp.Items
                    ' Cancellation is checked once per shot, before any file is copied for that
                    ' shot.
                    cancellationToken.ThrowIfCancellationRequested()

                    ' The after image always exists here, because the initial filter checked
                    ' File.Exists on OutputImagePath.
                    Dim afterWebPath = MakeRelativeWebPath(outputFolder, shot.OutputImagePath)
                    Dim beforeWebPath As String = String.Empty
                    ' The before path stays empty unless the task claims a baseline and the
                    ' baseline file actually exists. An empty data-before makes the script fall
                    ' back to the after image.
                    If shot.HasBaseline AndAlso
                       Not String.IsNullOrWhiteSpace(shot.BaselineImagePath) AndAlso
                       File.Exists(shot.BaselineImagePath) Then
                        ' Either a path relative to the output folder, or a file URI when copying
                        ' the baseline into baseline_ref fails.
                        beforeWebPath = EnsureLocalRelativeBaselinePath(outputFolder, baselineRefDir,
                                                                        shot.BaselineImagePath, shot.FileName)
                    End If

                    Dim diffWebPath As String = String.Empty
                    If Not String.IsNullOrWhiteSpace(shot.DiffImagePath) AndAlso File.Exists(shot.DiffImagePath) Then
                        diffWebPath = MakeRelativeWebPath(outputFolder, shot.DiffImagePath)
                    End If

                    ' Produces classes such as "device-col device-pc". The flex sizing rules in
                    ' AppendStyles exist only for device-pc, device-tb and device-sp.
                    Dim deviceClass As String = "device-col device-" & WebUtility.HtmlEncode(shot.DeviceCode)
                    Dim shotBadge As String = BuildShotBadgeHtml(shot)
                    Dim encodedDimensions As String = WebUtility.HtmlEncode(shot.DimensionsText)

                    ' These three attributes are the image sources that setColMode swaps between.
                    ' Any of them may be empty, and an empty one is skipped by the script.
                    sb.AppendFormat("        <article class=""{0}"" data-after=""{1}"" data-before=""{2}"" data-diff=""{3}"">",
                                    deviceClass,
                                    WebUtility.HtmlEncode(afterWebPath),
                                    WebUtility.HtmlEncode(beforeWebPath),
                                    WebUtility.HtmlEncode(diffWebPath)).AppendLine()

                    sb.AppendLine("          <div class=""device-header"">")
                    sb.AppendFormat("            <div><strong>{0}</strong> <span class=""dim-text"">{1}</span></div>",
                                    WebUtility.HtmlEncode(shot.DeviceName), encodedDimensions).AppendLine()
                    sb.AppendFormat("            <div>{0}</div>", shotBadge).AppendLine()
                    sb.AppendLine("          </div>")

                    ' Mode tabs are rendered only when there is an alternative to the after image.
                    ' A column with no tabs still follows the global mode buttons through
                    ' setColMode.
                    If Not String.IsNullOrEmpty(beforeWebPath) OrElse Not String.IsNullOrEmpty(diffWebPath) Then
                        sb.AppendLine("          <div class=""mode-tabs"">")
                        sb.AppendLine("            <button type=""button"" class=""mode-tab active"" data-mode=""after"">更新後</button>")
                        If Not String.IsNullOrEmpty(beforeWebPath) Then
                            sb.AppendLine("            <button type=""button"" class=""mode-tab"" data-mode=""before"">更新前</button>")
                        End If
                        If Not String.IsNullOrEmpty(diffWebPath) Then
                            sb.AppendLine("            <button type=""button"" class=""mode-tab"" data-mode=""diff"">差分</button>")
                        End If
                        sb.AppendLine("          </div>")
                    End If

                    sb.AppendLine("          <div class=""shot-frame"">")
                    ' The img starts on the after image, matching the tab marked active and the
                    ' global button marked active. Lazy loading defers images for cards far down
                    ' the page.
                    sb.AppendFormat("            <img class=""shot-img"" src=""{0}"" alt=""{1} {2}"" loading=""lazy"">",
                                    WebUtility.HtmlEncode(afterWebPath), encodedUrl, WebUtility.HtmlEncode(shot.DeviceName)).AppendLine()
                    sb.AppendLine("          </div>")
                    sb.AppendLine("        </article>")
                Next

                sb.AppendLine("      </div>")
                sb.AppendLine("    </section>")
            Next

            sb.AppendLine("  </main>")
            ' A single lightbox shared by all screenshots; the script fills its image and caption
            ' on click.
            sb.AppendLine("  <div id=""lightbox"" class=""lightbox"" aria-hidden=""true"">")
            sb.AppendLine("    <div class=""lightbox-bar"">")
            sb.AppendLine("      <span id=""lightboxCaption""></span>")
            sb.AppendLine("      <button type=""button"" id=""lightboxClose"" class=""lightbox-close"">閉じる (ESC)</button>")
            sb.AppendLine("    </div>")
            sb.AppendLine("    <div class=""lightbox-body"">")
            sb.AppendLine("      <img id=""lightboxImg"" src="""" alt=""拡大プレビュー"">")
            sb.AppendLine("    </div>")
            sb.AppendLine("  </div>")

            sb.AppendLine("  <footer class=""page-footer"">")
            sb.AppendFormat("    全ページ縦長スクショ＆表示崩れチェッカー / 提供：<a href=""{0}"" target=""_blank"" rel=""noopener noreferrer"">HP作成ソフト SIRIUS2（{0}）</a>",
                            SiriusUrl).AppendLine()
            sb.AppendLine("  </footer>")

            ' The script is placed after all markup, so its querySelectorAll calls find every
            ' card, column and image as soon as it runs.
            sb.AppendLine("  <script>")
            AppendScript(sb)
            sb.AppendLine("  </script>")

            sb.AppendLine("</body>")
            sb.AppendLine("</html>")

            ' Overwrites any existing gallery.html. UTF8Encoding(True) writes a byte-order mark
            ' along with the UTF-8 text.
            Dim galleryPath = Path.Combine(outputFolder, "gallery.html")
            Try
                ErrorMessageHelper.ExecuteWithFileLockRetry(
                    Sub() File.WriteAllText(galleryPath, sb.ToString(), New UTF8Encoding(True)),
                    2,
                    250)
            Catch ex As Exception
                ' Any write failure is rethrown as InvalidOperationException with a user-facing
                ' message; the original exception is kept as InnerException.
                Throw New InvalidOperationException(ErrorMessageHelper.FormatFriendlyMessage(ex, "HTMLギャラリー保存", galleryPath), ex)
            End Try

            Return galleryPath
        End Function

        ''' <summary>
        ''' Null is treated as an empty code, and matching ignores case. Unknown codes get 9 so they
        ''' sort after the three known devices.
        ''' </summary>
        Private Shared Function GetDeviceOrder(deviceCode As String) As Integer
            Select Case (If(deviceCode, String.Empty)).ToLowerInvariant()
                Case "pc" : Return 1
                Case "tb" : Return 2
                Case "sp" : Return 3
                Case Else : Return 9
            End Select
        End Function

        ''' <summary>
        ''' Checks run in priority order: no rate (MaxDiffRate below 0), then any Major shot, then
        ''' any pixel diff, then "no diff". Rates print with two decimals, for example 1.234 shows
        ''' as 1.23, using the current culture's decimal separator.
        ''' </summary>
        Private Shared Function BuildGroupBadgeHtml(grp As UrlGalleryGroup) As String
            If grp.MaxDiffRate < 0 Then
                Return "<span class=""badge badge-neutral"">基準比較なし</span>"
            End If
            If grp.HasMajorDiff Then
                Return String.Format("<span class=""badge badge-danger"">最大差分 {0:0.00}%（要確認）</span>", grp.MaxDiffRate)
            End If
            If grp.HasDiff Then
                Return String.Format("<span class=""badge badge-warn"">最大差分 {0:0.00}%（軽微）</span>", grp.MaxDiffRate)
            End If
            Return "<span class=""badge badge-ok"">差分なし (0.00%)</span>"
        End Function

        ''' <summary>
        ''' Severity alone picks the badge colour. Any Severity other than Major, Minor or NoChange
        ''' shows the neutral "new" badge, and DiffRateDisplay is encoded because it is inserted
        ''' into markup.
        ''' </summary>
        Private Shared Function BuildShotBadgeHtml(shot As CaptureTask) As String
            Select Case shot.Severity
                Case DiffSeverity.Major
                    Return String.Format("<span class=""badge badge-danger"">差分 {0}</span>", WebUtility.HtmlEncode(shot.DiffRateDisplay))
                Case DiffSeverity.Minor
                    Return String.Format("<span class=""badge badge-warn"">差分 {0}</span>", WebUtility.HtmlEncode(shot.DiffRateDisplay))
                Case DiffSeverity.NoChange
                    Return "<span class=""badge badge-ok"">変更なし 0.00%</span>"
                Case Else
                    Return "<span class=""badge badge-neutral"">新規</span>"
            End Select
        End Function

        ''' <summary>
        ''' Returns a link the gallery can load for a baseline image. A baseline already inside the
        ''' output folder is linked in place. Otherwise it is copied into baselineRefDir and linked
        ''' there, and if the copy fails the absolute file URI of the original is returned.
        ''' </summary>
        Private Shared Function EnsureLocalRelativeBaselinePath(outputFolder As String,
                                                                baselineRefDir As String,
                                                                baselineFullPath As String,
                                                                fileName As String) As String
            ' The trailing separator keeps a sibling folder such as "C:\out2" from passing the
            ' prefix test for "C:\out". Comparison ignores case.
            Dim outputFolderPrefix = Path.GetFullPath(outputFolder).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim normalizedBaselinePath = Path.GetFullPath(baselineFullPath)

            If normalizedBaselinePath.StartsWith(outputFolderPrefix, StringComparison.OrdinalIgnoreCase) Then
                Return MakeRelativeWebPath(outputFolder, normalizedBaselinePath)
            End If

            ' Created outside the Try, so a failure to create baseline_ref propagates to the
            ' caller instead of falling back to a file URI.
            Directory.CreateDirectory(baselineRefDir)
            ' The copy takes the task's FileName stem plus the baseline's own extension. For
            ' example, FileName "top_pc.png" with baseline "x.jpg" gives "top_pc.jpg", and any
            ' existing file of that name is overwritten.
            Dim copiedName = Path.GetFileNameWithoutExtension(fileName) & Path.GetExtension(normalizedBaselinePath)
            Dim copiedPath = Path.Combine(baselineRefDir, copiedName)

            Try
                ErrorMessageHelper.ExecuteWithFileLockRetry(
                    Sub() File.Copy(normalizedBaselinePath, copiedPath, True),
                    2,
                    250)
                Return MakeRelativeWebPath(outputFolder, copiedPath)
            Catch
                ' Any exception from the copy lands here. The absolute file URI keeps the before
                ' view pointing at the original location instead of dropping it.
                Return New Uri(normalizedBaselinePath).AbsoluteUri
            End Try
        End Function

        ''' <summary>
        ''' Converts targetPath to a forward-slash path relative to baseFolder for use in src and
        ''' data-* attributes. For example, base "C:\out" and target "C:\out\pc\a.png" give
        ''' "pc/a.png".
        ''' </summary>
        Private Shared Function MakeRelativeWebPath(baseFolder As String, targetPath As String) As String
            ' Without the trailing separator, Uri would treat the last folder name as a file, and
            ' MakeRelativeUri would resolve against the parent folder.
            Dim basePrefix = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim baseUri As New Uri(basePrefix)
            Dim targetUri As New Uri(Path.GetFullPath(targetPath))
            ' MakeRelativeUri percent-escapes characters such as spaces; unescaping restores the
            ' literal file name, and callers HTML-encode the result before emitting it.
            Return Uri.UnescapeDataString(baseUri.MakeRelativeUri(targetUri).ToString()).Replace("\"c, "/"c)
        End Function

        ''' <summary>
        ''' Class names here must match those emitted by GenerateGalleryHtml and toggled by
        ''' AppendScript, for example active, open, and the device-* columns.
        ''' </summary>
        Private Shared Sub AppendStyles(sb As StringBuilder)
            sb.AppendLine("    * { box-sizing: border-box; }")
            sb.AppendLine("    body { margin: 0; font-family: 'Yu Gothic UI', 'Meiryo', sans-serif; background: #F8FAFC; color: #1E293B; }")
            sb.AppendLine("    .page-header { background: #1B3A5C; color: #FFFFFF; padding: 20px 24px; }")
            sb.AppendLine("    .header-inner { max-width: 1680px; margin: 0 auto; display: flex; flex-wrap: wrap; justify-content: space-between; align-items: center; gap: 16px; }")
            sb.AppendLine("    .page-header h1 { margin: 0 0 6px 0; font-size: 20px; font-weight: 700; }")
            sb.AppendLine("    .meta { margin: 0; font-size: 12px; color: #CBD5E1; }")
            sb.AppendLine("    .kpi-row { display: flex; gap: 10px; flex-wrap: wrap; }")
            sb.AppendLine("    .kpi { background: rgba(255,255,255,0.12); border-radius: 8px; padding: 8px 14px; min-width: 96px; text-align: center; }")
            sb.AppendLine("    .kpi-warn { background: rgba(180,83,9,0.30); }")
            sb.AppendLine("    .kpi-danger { background: rgba(185,28,28,0.34); }")
            sb.AppendLine("    .kpi-label { display: block; font-size: 11px; color: #E2E8F0; }")
            sb.AppendLine("    .kpi-val { display: block; font-size: 18px; font-weight: 700; margin-top: 2px; }")
            ' The sticky toolbar stays visible while scrolling, and its z-index of 20 keeps it
            ' below the lightbox at 100.
            sb.AppendLine("    .toolbar { background: #FFFFFF; border-bottom: 1px solid #E2E8F0; padding: 12px 24px; position: sticky; top: 0; z-index: 20; }")
            sb.AppendLine("    .toolbar-inner { max-width: 1680px; margin: 0 auto; display: flex; flex-wrap: wrap; align-items: center; gap: 12px; }")
            sb.AppendLine("    .search-box { flex: 1 1 260px; max-width: 420px; padding: 8px 12px; border: 1px solid #CBD5E1; border-radius: 6px; font-size: 13px; }")
            sb.AppendLine("    .btn-group { display: flex; align-items: center; gap: 6px; flex-wrap: wrap; }")
            sb.AppendLine("    .toolbar-label { font-size: 12px; color: #64748B; margin-right: 2px; }")
            sb.AppendLine("    .filter-btn, .global-mode-btn { padding: 6px 12px; border: 1px solid #CBD5E1; background: #FFFFFF; color: #334155; border-radius: 6px; cursor: pointer; font-size: 12px; }")
            sb.AppendLine("    .filter-btn.active { background: #2563EB; color: #FFFFFF; border-color: #2563EB; }")
            sb.AppendLine("    .global-mode-btn.active { background: #0D9488; color: #FFFFFF; border-color: #0D9488; }")
            sb.AppendLine("    .container { max-width: 1680px; margin: 20px auto; padding: 0 24px 40px 24px; display: flex; flex-direction: column; gap: 20px; }")
            sb.AppendLine("    .url-card { background: #FFFFFF; border: 1px solid #E2E8F0; border-radius: 10px; overflow: hidden; box-shadow: 0 1px 3px rgba(15,23,42,0.05); }")
            sb.AppendLine("    .url-card-header { padding: 12px 16px; background: #F1F5F9; border-bottom: 1px solid #E2E8F0; display: flex; flex-wrap: wrap; justify-content: space-between; align-items: center; gap: 8px; }")
            sb.AppendLine("    .url-title { display: flex; align-items: center; gap: 8px; word-break: break-all; font-size: 14px; font-weight: 600; }")
            sb.AppendLine("    .url-no { background: #1B3A5C; color: #FFFFFF; padding: 2px 7px; border-radius: 4px; font-size: 11px; }")
            sb.AppendLine("    .url-title a { color: #1B3A5C; text-decoration: none; }")
            sb.AppendLine("    .url-title a:hover { text-decoration: underline; }")
            sb.AppendLine("    .devices-grid { display: flex; flex-wrap: wrap; gap: 16px; padding: 16px; align-items: flex-start; }")
            sb.AppendLine("    .device-col { border: 1px solid #E2E8F0; border-radius: 8px; background: #F8FAFC; overflow: hidden; display: flex; flex-direction: column; }")
            ' Flex grow weights give the PC column the most width, then tablet, then phone; the
            ' basis widths make columns wrap onto new rows on narrow screens.
            sb.AppendLine("    .device-pc { flex: 2.4 1 540px; }")
            sb.AppendLine("    .device-tb { flex: 1.3 1 300px; }")
            sb.AppendLine("    .device-sp { flex: 1.0 1 220px; }")
            sb.AppendLine("    .device-header { padding: 8px 12px; background: #FFFFFF; border-bottom: 1px solid #E2E8F0; display: flex; justify-content: space-between; align-items: center; gap: 8px; font-size: 12px; }")
            sb.AppendLine("    .dim-text { color: #64748B; font-size: 11px; margin-left: 4px; }")
            sb.AppendLine("    .mode-tabs { display: flex; gap: 4px; padding: 6px 10px; background: #F1F5F9; border-bottom: 1px solid #E2E8F0; }")
            sb.AppendLine("    .mode-tab { border: 1px solid #CBD5E1; background: #FFFFFF; color: #334155; font-size: 11px; padding: 3px 10px; border-radius: 4px; cursor: pointer; }")
            sb.AppendLine("    .mode-tab.active { background: #2563EB; color: #FFFFFF; border-color: #2563EB; }")
            ' Full-page captures can be very tall, so each frame is capped in height and scrolls
            ' on its own instead of stretching the card.
            sb.AppendLine("    .shot-frame { max-height: 580px; overflow-y: auto; background: #E2E8F0; padding: 8px; }")
            sb.AppendLine("    .shot-img { width: 100%; height: auto; display: block; border-radius: 4px; cursor: zoom-in; background: #FFFFFF; box-shadow: 0 1px 4px rgba(0,0,0,0.12); }")
            sb.AppendLine("    .badge { display: inline-block; padding: 2px 8px; border-radius: 999px; font-size: 11px; font-weight: 600; }")
            sb.AppendLine("    .badge-danger { background: #FEF2F2; color: #B91C1C; border: 1px solid #FECACA; }")
            sb.AppendLine("    .badge-warn { background: #FFFBEB; color: #B45309; border: 1px solid #FDE68A; }")
            sb.AppendLine("    .badge-ok { background: #F0FDFA; color: #0F766E; border: 1px solid #99F6E4; }")
            sb.AppendLine("    .badge-neutral { background: #F1F5F9; color: #475569; border: 1px solid #CBD5E1; }")
            ' The lightbox stays hidden until the script adds the open class, which switches it to
            ' a flex column.
            sb.AppendLine("    .lightbox { position: fixed; inset: 0; background: rgba(15,23,42,0.88); display: none; flex-direction: column; z-index: 100; }")
            sb.AppendLine("    .lightbox.open { display: flex; }")
            sb.AppendLine("    .lightbox-bar { display: flex; justify-content: space-between; align-items: center; padding: 10px 20px; background: #0F172A; color: #F8FAFC; font-size: 13px; }")
            sb.AppendLine("    .lightbox-close { background: #2563EB; color: #FFFFFF; border: none; padding: 6px 14px; border-radius: 6px; cursor: pointer; font-size: 12px; }")
            sb.AppendLine("    .lightbox-body { flex: 1; overflow: auto; text-align: center; padding: 20px; }")
            sb.AppendLine("    .lightbox-body img { max-width: 100%; height: auto; box-shadow: 0 8px 32px rgba(0,0,0,0.45); background: #FFFFFF; }")
            sb.AppendLine("    .page-footer { text-align: center; padding: 18px; color: #64748B; font-size: 12px; border-top: 1px solid #E2E8F0; background: #FFFFFF; }")
            sb.AppendLine("    .page-footer a { color: #1B3A5C; text-decoration: none; }")
            sb.AppendLine("    .page-footer a:hover { text-decoration: underline; }")
        End Sub

        Private Shared Sub AppendScript(sb As StringBuilder)
            ' The wrapper function keeps the script's variables out of the global scope of the
            ' generated page.
            sb.AppendLine("    (function(){")
            ' Shared between the filter buttons and the search box, so each call to applyFilters
            ' combines the current text with the current button.
            sb.AppendLine("      var currentFilter = 'all';")
            sb.AppendLine("      var searchInput = document.getElementById('searchInput');")
            ' The card list is captured once at load; no cards are added later, so it never needs
            ' refreshing.
            sb.AppendLine("      var cards = Array.prototype.slice.call(document.querySelectorAll('.url-card'));")
            sb.AppendLine("      function applyFilters(){")
            sb.AppendLine("        var q = (searchInput.value || '').trim().toLowerCase();")
            sb.AppendLine("        cards.forEach(function(card){")
            ' An empty query matches every card. Otherwise the lowercased query must appear as a
            ' substring of the lowercased data-url.
            sb.AppendLine("          var matchText = !q || (card.getAttribute('data-url') || '').indexOf(q) >= 0;")
            sb.AppendLine("          var matchType = true;")
            sb.AppendLine("          if(currentFilter === 'diff'){ matchType = card.getAttribute('data-has-diff') === '1'; }")
            sb.AppendLine("          else if(currentFilter === 'major'){ matchType = card.getAttribute('data-has-major') === '1'; }")
            ' A card is shown only when both the text test and the type test pass; an empty
            ' display value restores the stylesheet's layout.
            sb.AppendLine("          card.style.display = (matchText && matchType) ? '' : 'none';")
            sb.AppendLine("        });")
            sb.AppendLine("      }")
            sb.AppendLine("      searchInput.addEventListener('input', applyFilters);")
            sb.AppendLine("      document.querySelectorAll('.filter-btn').forEach(function(btn){")
            sb.AppendLine("        btn.addEventListener('click', function(){")
            sb.AppendLine("          document.querySelectorAll('.filter-btn').forEach(function(b){ b.classList.remove('active'); });")
            sb.AppendLine("          btn.classList.add('active');")
            sb.AppendLine("          currentFilter = btn.getAttribute('data-filter');")
            sb.AppendLine("          applyFilters();")
            sb.AppendLine("        });")
            sb.AppendLine("      });")
            sb.AppendLine("      function setColMode(col, mode){")
            sb.AppendLine("        var src = col.getAttribute('data-' + mode);")
            ' An empty or missing data-* attribute is falsy, so requesting before or diff on a
            ' shot without that image falls back to after, and the after tab is highlighted.
            sb.AppendLine("        if(!src){ src = col.getAttribute('data-after'); mode = 'after'; }")
            sb.AppendLine("        var img = col.querySelector('.shot-img');")
            sb.AppendLine("        if(img && src){ img.src = src; }")
            sb.AppendLine("        col.querySelectorAll('.mode-tab').forEach(function(t){")
            ' Exactly one tab, the one matching the resolved mode, ends up active. Columns without
            ' tabs simply have nothing to toggle.
            sb.AppendLine("          t.classList.toggle('active', t.getAttribute('data-mode') === mode);")
            sb.AppendLine("        });")
            sb.AppendLine("      }")
            sb.AppendLine("      document.querySelectorAll('.device-col').forEach(function(col){")
            sb.AppendLine("        col.querySelectorAll('.mode-tab').forEach(function(tab){")
            sb.AppendLine("          tab.addEventListener('click', function(){ setColMode(col, tab.getAttribute('data-mode')); });")
            sb.AppendLine("        });")
            sb.AppendLine("      });")
            sb.AppendLine("      document.querySelectorAll('.global-mode-btn').forEach(function(btn){")
            sb.AppendLine("        btn.addEventListener('click', function(){")
            sb.AppendLine("          document.querySelectorAll('.global-mode-btn').forEach(function(b){ b.classList.remove('active'); });")
            sb.AppendLine("          btn.classList.add('active');")
            sb.AppendLine("          var mode = btn.getAttribute('data-mode');")
            ' The global mode is applied to every column at once. Later per-column tab clicks
            ' override it for that column without changing which global button looks active.
            sb.AppendLine("          document.querySelectorAll('.device-col').forEach(function(col){ setColMode(col, mode); });")
            sb.AppendLine("        });")
            sb.AppendLine("      });")
            sb.AppendLine("      var lb = document.getElementById('lightbox');")
            sb.AppendLine("      var lbImg = document.getElementById('lightboxImg');")
            sb.AppendLine("      var lbCap = document.getElementById('lightboxCaption');")
            sb.AppendLine("      document.querySelectorAll('.shot-img').forEach(function(img){")
            sb.AppendLine("        img.addEventListener('click', function(){")
            ' The lightbox copies the image's current src, so it enlarges whichever of before,
            ' after or diff the column is showing.
            sb.AppendLine("          lbImg.src = img.src;")
            sb.AppendLine("          lbCap.textContent = img.alt || '';")
            sb.AppendLine("          lb.classList.add('open');")
            sb.AppendLine("          lb.setAttribute('aria-hidden', 'false');")
            sb.AppendLine("        });")
            sb.AppendLine("      });")
            sb.AppendLine("      function closeLb(){ lb.classList.remove('open'); lb.setAttribute('aria-hidden', 'true'); }")
            sb.AppendLine("      document.getElementById('lightboxClose').addEventListener('click', closeLb);")
            ' Clicks on the dark backdrop or on the lightbox-body padding close it; clicks on the
            ' image itself do not.
            sb.AppendLine("      lb.addEventListener('click', function(e){ if(e.target === lb || e.target === lbImg.parentNode){ closeLb(); } });")
            ' Escape calls closeLb even when the lightbox is already closed; removing the class
            ' and setting aria-hidden again has no visible effect.
            sb.AppendLine("      document.addEventListener('keydown', function(e){ if(e.key === 'Escape'){ closeLb(); } });")
            sb.AppendLine("    })();")
        End Sub

    End Class

End Namespace
