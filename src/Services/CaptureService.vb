' Loads web pages in a hidden WebView2 control under per-device emulation, saves full-height
' screenshots, and optionally compares each image with a baseline. ExecuteBatchAsync walks the
' tasks one by one and calls CaptureSinglePageAsync for each. That method applies the emulation
' over the DevTools protocol, navigates, waits for the document and its fonts, optionally scrolls
' to pull in lazy content, measures the page height, and then captures either one clip or several
' slices that it stitches together with GDI+. Every step reuses the single form and core built by
' InitializeAsync, so the batch awaits each capture before it starts the next. Dispose tears both
' down, and any later InitializeAsync call throws.
Imports System.ComponentModel
Imports System.IO
Imports System.Net.Http
Imports System.Threading
Imports Newtonsoft.Json.Linq
Imports PageCaptureDiffChecker.Models
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms

Namespace Services
''' <summary>
''' WebView2 を用いてデバイスプリセットに応じたページ撮影を実行するサービス。
''' 実装方針:
'''   - レスポンシブ scrollHeight の暴走を抑えるため CDP によるビューポート制約を採用する
'''   - 設定時間待機に加えて document.readyState / fonts.ready を確認する
'''   - full-page の場合は遅延ロード要素が埋まる程度のスクロールを行ってから撮影する
'''   - 撮影はページ全体の表示サイズで行い、作品全体フレームをそのまま保存する
'''   - ビューポート境界で撮影対象を分割せず、表示幅いっぱいの全体画像として再利用可能なサイズで保存する
'''   - ブラウザは可能な範囲で UI を隠し、スクロールバーのない捕捉結果にする
''' </summary>
Public NotInheritable Class CaptureService
    Implements IDisposable

    ''' <summary>
    ''' 1 枚の PNG として安全に保存できる高さの上限（px）。
    ''' WIC の内部フレームバッファや、スクロールバーを含まない一般的なディスプレイでの
    ''' 実用上の上限として 16,000 を採用する。これを超えるときは分割して撮影・保存する。
    ''' </summary>
    Private Const SingleShotMaxHeight As Integer = 16_000

    ''' <summary>
    ''' 非常に長いページを分割撮影する際の 1 枚あたり高さ（px）。
    ''' SingleShotMaxHeight 以下で十分小さく、かつレスポンシブ表示崩壊を避けられる値に固定する。
    ''' </summary>
    Private Const TileSliceHeight As Integer = 12_000

    ''' <summary>
    ''' 過度に長いページを全体撮影しすぎないための上限（px）。
    ''' </summary>
    Private Const MaxTotalCaptureHeight As Integer = 40_000

    ''' <summary>
    ''' 段階的スクロールの最大ステップ数。無限スクロール型のページで無限ループを避けるための安全弁。
    ''' </summary>
    Private Const MaxLazyScrollSteps As Integer = 55

    ''' <summary>
    ''' Hidden window that hosts the WebView2 control. It is resized to the preset viewport before
    ''' each capture. It is Nothing until InitializeAsync runs and again after
    ''' ReleaseWebViewResources.
    ''' </summary>
    Private _hostForm As OffscreenCaptureHostForm
    Private _webView As WebView2
    ''' <summary>
    ''' Becomes True only at the very end of a successful InitializeAsync. ReleaseWebViewResources
    ''' clears it, which forces the next call to rebuild everything.
    ''' </summary>
    Private _isInitialized As Boolean
    ''' <summary>
    ''' Once set by Dispose, InitializeAsync throws, and a second Dispose call does nothing.
    ''' </summary>
    Private _isDisposed As Boolean

    ''' <summary>
    ''' Creates nothing here. The form and browser come from InitializeAsync, which every capture
    ''' entry point awaits first.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' 撮影処理の開始前に Microsoft Edge WebView2 ランタイムの導入有無を確認する。
    ''' 未導入端末ではユーザーへ公式案内を提示するため、呼び出し元から利用する。
    ''' </summary>
    Public Shared Function IsWebView2RuntimeAvailable(ByRef versionString As String) As Boolean
        ' Cleared first, so the caller gets an empty string whenever the result is False.
        versionString = String.Empty

        Try
            ' With no arguments this asks for the installed runtime. A blank result and a thrown
            ' exception are both treated as "not installed".
            Dim version = CoreWebView2Environment.GetAvailableBrowserVersionString()
            If Not String.IsNullOrWhiteSpace(version) Then
                versionString = version
                Return True
            End If
        Catch
            ' ランタイム未導入・破損などでは例外ではなく未導入扱いとして処理する。
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Setting Handled without supplying a new window cancels the popup, so window.open and
    ''' target=_blank links stay inside the single capture view.
    ''' </summary>
    Private Sub OnNewWindowRequested(sender As Object, e As CoreWebView2NewWindowRequestedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Borderless host window that lives off screen. It lets the control run inside a real shown
    ''' window without appearing to the user or taking focus.
    ''' </summary>
    Private NotInheritable Class OffscreenCaptureHostForm
        Inherits Form

        Private Const WS_EX_TOOLWINDOW As Integer = &H80
        Private Const WS_EX_NOACTIVATE As Integer = &H8000000

        Public Sub New()
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            ' The window is really shown, but at coordinates no monitor covers, so nothing is
            ' visible.
            Location = New Point(-32000, -32000)
            ' Placeholder size only. CaptureSinglePageAsync replaces it with each preset's
            ' viewport.
            Size = New Size(1440, 900)
            BackColor = Color.White
        End Sub

        ''' <summary>
        ''' Returning True lets Show() display the form without activating it, so a running capture
        ''' does not steal focus from the app.
        ''' </summary>
        Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property CreateParams As CreateParams
            Get
                Dim cp = MyBase.CreateParams
                ' The tool-window style keeps the form out of the taskbar and Alt+Tab lists. The
                ' no-activate style stops clicks from activating it.
                cp.ExStyle = cp.ExStyle Or WS_EX_TOOLWINDOW Or WS_EX_NOACTIVATE
                Return cp
            End Get
        End Property
    End Class

    ''' <summary>
    ''' WebView2 とホストフォームを初期化する。
    ''' オフスクリーン表示にし、ブラウザ設定と CDP の初期設定を内部で行う。
    ''' </summary>
    Public Async Function InitializeAsync(cancellationToken As CancellationToken) As Task
        ' After Dispose the service cannot be revived, so reuse fails loudly.
        If _isDisposed Then
            Throw New ObjectDisposedException(NameOf(CaptureService))
        End If

        ' Repeated calls are cheap: the batch and each single capture both call this, and only the
        ' first one builds anything.
        If _isInitialized AndAlso _webView IsNot Nothing AndAlso _webView.CoreWebView2 IsNot Nothing Then
            Return
        End If

        Dim runtimeVersion = String.Empty
        ' The runtime check runs before any window is created, so a missing runtime produces an
        ' explanatory message instead of a failure deep inside EnsureCoreWebView2Async.
        If Not IsWebView2RuntimeAvailable(runtimeVersion) Then
            Throw New InvalidOperationException(
                "Microsoft Edge WebView2 ランタイムがインストールされていません。" & Environment.NewLine &
                "公式サイト（https://developer.microsoft.com/ja-jp/microsoft-edge/webview2/）から導入後に再実行してください。")
        End If

        cancellationToken.ThrowIfCancellationRequested()

        ' Discards leftovers from an earlier failed or stale initialization before creating fresh
        ' objects.
        ReleaseWebViewResources()

        _hostForm = New OffscreenCaptureHostForm()
        _webView = New WebView2() With {
            .Dock = DockStyle.Fill
        }

        Try
            _hostForm.Controls.Add(_webView)
            ' The form is shown before the core is created, so the control is hosted in a live
            ' window when WebView2 attaches to it.
            _hostForm.Show()

            ' A fixed per-user profile folder, so cookies and cache are kept between runs. The
            ' folder is created first in case it does not exist yet.
            Dim userDataFolder = Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "WELDALIA", "PageCaptureDiffChecker", "WebView2Profile")
            Directory.CreateDirectory(userDataFolder)

            ' Hidden scrollbars keep scrollbar strips out of captures. Requiring a user gesture
            ' for autoplay stops media from starting on its own while pages load.
            Dim envOptions = New CoreWebView2EnvironmentOptions(
                "--hide-scrollbars --disable-gpu-vsync --autoplay-policy=user-gesture-required")
            ' Passing Nothing as the browser folder selects the installed runtime, with the custom
            ' profile and arguments.
            Dim webViewEnvironment = Await CoreWebView2Environment.CreateAsync(Nothing, userDataFolder, envOptions)

            ' Cancellation is checked between the slow awaits. If it throws, the outer Catch
            ' releases the half-built form and view.
            cancellationToken.ThrowIfCancellationRequested()
            Await _webView.EnsureCoreWebView2Async(webViewEnvironment)

            cancellationToken.ThrowIfCancellationRequested()

            Dim core = _webView.CoreWebView2
            ' Turns off the default dialog UI, DevTools, the status bar and zoom controls so no
            ' page or input can change what gets captured. The built-in error page stays on.
            core.Settings.AreDefaultScriptDialogsEnabled = False
            core.Settings.AreDevToolsEnabled = False
            core.Settings.IsStatusBarEnabled = False
            core.Settings.IsBuiltInErrorPageEnabled = True
            core.Settings.IsZoomControlEnabled = False
            ' Removed again in ReleaseWebViewResources before the control is disposed.
            AddHandler core.NewWindowRequested, AddressOf OnNewWindowRequested

            ' Both protocol calls are best effort: if one is rejected, initialization still
            ' succeeds.
            Try
                Await core.CallDevToolsProtocolMethodAsync("Page.enable", "{}")
            Catch
            End Try
            Try
                Await core.CallDevToolsProtocolMethodAsync("Emulation.setScrollbarsHidden", "{""hidden"":true}")
            Catch
            End Try

            ' Reached only when every step above succeeded, so a True flag always comes with a
            ' live core.
            _isInitialized = True
        Catch
            ' On any failure, including cancellation, the form and view are torn down and the
            ' exception is rethrown. The flag stays False, so the next call starts over cleanly.
            ReleaseWebViewResources()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 複数タスクの順次撮影を実行する。
    ''' 1 件失敗しても他処理を継続し、結果はタスクオブジェクトへ反映する。
    ''' </summary>
    Public Async Function ExecuteBatchAsync(
        tasks As IList(Of CaptureTask),
        presetMap As IDictionary(Of String, DevicePreset),
        options As CaptureOptions,
        progress As IProgress(Of CaptureProgressInfo),
        cancellationToken As CancellationToken) As Task
        ' An empty or missing list returns before options are validated or the browser is started.
        If tasks Is Nothing OrElse tasks.Count = 0 Then Return
        If options Is Nothing Then Throw New ArgumentNullException(NameOf(options))

        Dim destinationError = String.Empty
        ' Writability is checked once for the whole batch. A failure aborts the batch with an
        ' exception rather than marking individual tasks.
        If Not ErrorMessageHelper.TryEnsureDirectoryWritable(options.OutputFolder, destinationError) Then
            Throw New InvalidOperationException(destinationError)
        End If

        Await InitializeAsync(cancellationToken)

        ' completed counts tasks that finished, whether they succeeded, failed or had no preset.
        ' Cancelled tasks are not counted.
        Dim total = tasks.Count
        Dim completed = 0

        For Each item In tasks
            ' Handles cancellation that arrives between tasks: each remaining item is marked
            ' Cancelled as the loop passes over it.
            If cancellationToken.IsCancellationRequested Then
                item.Status = CaptureTaskStatus.Cancelled
                Continue For
            End If

            Dim preset As DevicePreset = Nothing
            ' A missing preset fails only this item. completed is incremented here because
            ' Continue For skips the increment at the end of the loop, and no progress is reported
            ' for this item.
            If Not presetMap.TryGetValue(item.DeviceCode, preset) Then
                item.Status = CaptureTaskStatus.Failed
                item.Severity = DiffSeverity.Failed
                item.ErrorMessage = "デバイスプリセット定義が見つかりません: " & item.DeviceCode
                completed += 1
                Continue For
            End If

            item.Status = CaptureTaskStatus.Capturing
            item.ErrorMessage = String.Empty
            ' The message uses completed + 1 as a 1-based position. For example, with 2 items done
            ' out of 5 it reads "(3/5)".
            ReportProgress(progress, completed, total, item, $"撮影中 ({completed + 1}/{total}): [{preset.ShortLabel}] {item.Url}")

            Try
                ' Captures and writes the image, then returns the saved image's pixel size.
                Dim snapshotSize = Await CaptureSinglePageAsync(
                    item.Url, preset, item.OutputImagePath, options, cancellationToken)
                item.ImageWidth = snapshotSize.Width
                item.ImageHeight = snapshotSize.Height
                item.CapturedAt = DateTime.Now

                ' Comparison runs only when a baseline folder is configured and exists. Otherwise
                ' the item is marked NoBaseline and any earlier diff data is cleared.
                If Not String.IsNullOrWhiteSpace(options.BaselineFolder) AndAlso
                   Directory.Exists(options.BaselineFolder) Then
                    item.Status = CaptureTaskStatus.Comparing
                    ReportProgress(progress, completed, total, item, $"差分チェック中 ({completed + 1}/{total}): [{preset.ShortLabel}] {item.FileName}")

                    Dim baselinePath = ImageDiffService.FindBaselineImagePath(options.BaselineFolder, item.FileName)
                    Dim diffImagePath = ImageDiffService.GetDiffImageOutputPath(options.OutputFolder, item.FileName)
                    ' Options are read into locals before the work moves to the thread pool.
                    Dim colorTolerance = options.GetSafeColorTolerance()
                    Dim saveDiffImage = options.SaveDiffImageWhenZero

                    Dim result As DiffResult
                    Try
                        ' The pixel comparison runs on a thread-pool thread so the calling thread
                        ' stays free; the WebView2 calls above stay on the original context.
                        result = Await Task.Run(
                            Function() ImageDiffService.CompareFiles(
                                baselinePath, item.OutputImagePath, diffImagePath, colorTolerance, saveDiffImage,
                                cancellationToken),
                            cancellationToken)
                    Catch ex As OperationCanceledException
                        ' Cancellation is rethrown to the outer handler, which stops the batch.
                        ' Any other comparison error becomes a DiffResult carrying the message,
                        ' and the item still ends as Completed.
                        Throw
                    Catch ex As Exception
                        ' HasBaseline reflects whether a baseline path was found, so the item can
                        ' tell "no baseline" apart from "baseline found but comparison failed".
                        result = New DiffResult With {
                            .HasBaseline = Not String.IsNullOrWhiteSpace(baselinePath),
                            .BaselineImagePath = baselinePath,
                            .ErrorMessage = ErrorMessageHelper.FormatFriendlyMessage(ex, "差分比較", item.FileName)
                        }
                    End Try
                    item.ApplyDiffResult(result)
                Else
                    item.ClearDiffInfo()
                    item.Severity = DiffSeverity.NoBaseline
                End If

                item.Status = CaptureTaskStatus.Completed
            Catch ex As OperationCanceledException
                ' Cancellation during a task marks this item Cancelled and every still-Pending
                ' item Cancelled too, then leaves the loop. completed is not incremented and no
                ' final progress is sent.
                item.Status = CaptureTaskStatus.Cancelled
                ReportProgress(progress, completed, total, item, "ユーザーによりキャンセルされました。")
                For Each remain In tasks
                    If remain.Status = CaptureTaskStatus.Pending Then
                        remain.Status = CaptureTaskStatus.Cancelled
                    End If
                Next
                Exit For
            Catch ex As Exception
                item.Status = CaptureTaskStatus.Failed
                item.Severity = DiffSeverity.Failed
                ' Messages that already contain the remedy marker, such as the offline message
                ' built in CaptureSinglePageAsync, are kept word for word. All other errors are
                ' reformatted with context.
                If TypeOf ex Is InvalidOperationException AndAlso ex.Message.Contains("対処：") Then
                    item.ErrorMessage = ex.Message
                Else
                    item.ErrorMessage = ErrorMessageHelper.FormatFriendlyMessage(ex, "ページ撮影・保存", item.Url)
                End If
            End Try

            ' Reached after success or an ordinary failure, so the "done" progress covers both.
            completed += 1
            ReportProgress(progress, completed, total, item, $"処理完了 ({completed}/{total}): [{preset.ShortLabel}] {item.FileName}")
        Next
    End Function

    ''' <summary>
    ''' 単一プリセットでページを開いて撮影する。
    ''' </summary>
    ''' <remarks>
    ''' まれに失敗しやすいページについては設定で一段階的なスクロール補助を掛ける。
    ''' 処理の流れは以下の通り:
    '''   1. ビューポート境界を無視するため CDP でデバイスメトリクスを固定する
    '''   2. ページ読み込み・fonts 読み込み完了待ちを行う
    '''   3. 必要なら遅延ロード対策を行う（必要に応じて段階的にスクロール）
    '''   4. ビューポート幅をそのまま使い、その高さで撮影する
    '''   5. 長い場合のみ縦方向 TileSliceHeight ごとに分割して撮影し一枚に結合する
    ''' </remarks>
    Public Async Function CaptureSinglePageAsync(
        url As String,
        preset As DevicePreset,
        outputPath As String,
        options As CaptureOptions,
        cancellationToken As CancellationToken) As Task(Of Size)
        ' Ensures the browser exists when this method is called directly rather than from the
        ' batch.
        Await InitializeAsync(cancellationToken)

        ' Fails fast without touching the browser when the URL needs the internet and the machine
        ' is offline. The message carries the remedy marker, so the batch shows it unchanged.
        If ErrorMessageHelper.RequiresExternalNetwork(url) AndAlso Not ErrorMessageHelper.IsNetworkAvailable() Then
            Throw New InvalidOperationException(
                "インターネットに接続されていません（オフライン状態です）。" & Environment.NewLine &
                "対象：" & url & Environment.NewLine &
                "対処：Wi-Fi・LANケーブル接続やプロキシ設定を確認してから再実行してください。")
        End If

        Dim core = _webView.CoreWebView2

        ' The host window is resized to the viewport. The device-metrics override applied next
        ' fixes the page's layout size.
        _hostForm.Size = New Size(preset.ViewportWidth, preset.ViewportHeight)

        ' Emulation must be applied before navigation so the user agent, touch setting and metrics
        ' affect the page as it loads.
        Await ApplyDeviceEmulationAsync(core, preset)
        Await NavigateAndWaitAsync(core, url, options.GetSafeTimeoutSeconds(), cancellationToken)
        Await WaitForDocumentAndFontsAsync(core, cancellationToken)

        If options.EnableLazyLoadScroll Then
            Await TriggerLazyLoadScrollAsync(core, preset.ViewportHeight, cancellationToken)
        End If

        ' An optional fixed pause after loading and lazy scrolling, for content that settles late.
        If options.WaitAfterLoadMs > 0 Then
            Await Task.Delay(options.WaitAfterLoadMs, cancellationToken)
        End If

        ' --- 撮影高さの計算 ----------------------------------------------------------
        Dim measuredHeight = Await MeasureFullPageHeightAsync(core, preset.ViewportHeight)

        ' レスポンシブ Web でビューポートに絶対幅指定された要素の左右サイドバー等が
        ' 高さエレメントとして計上される場合があり Layout だけだと過大評価になりやすい。
        ' 一方で JS 計測がビューポート幅でしか起因しない scrollHeight を下回る値を返すページでは
        ' max を採用するのが安全なため、双方から最大値を取り、現実的な上限で丸める。
        Dim totalHeight = Math.Max(preset.ViewportHeight, Math.Min(measuredHeight, MaxTotalCaptureHeight))

        ' Creates the output folder if needed. A bare file name has an empty directory and skips
        ' this step.
        Dim destinationFolder = Path.GetDirectoryName(outputPath)
        If Not String.IsNullOrEmpty(destinationFolder) AndAlso Not Directory.Exists(destinationFolder) Then
            Directory.CreateDirectory(destinationFolder)
        End If

        ' 通常のページは 1 回の full-page 相当キャプチャで取得できる。
        If totalHeight <= SingleShotMaxHeight Then
            ' totalHeight is the measured height clamped to the range from the viewport height up
            ' to MaxTotalCaptureHeight. With an 800 px viewport: a measured 500 becomes 800, a
            ' measured 60000 becomes 40000, and a measured 25000 stays 25000 and exceeds
            ' SingleShotMaxHeight, so it goes to the slicing path below. Heights up to 16000 are
            ' captured once, directly in the requested format and quality.
            Dim consolidatedBytes = Await CaptureClipBytesAsync(
                core, 0, 0, preset.ViewportWidth, totalHeight,
                options.OutputFormat, options.GetSafeJpegQuality())
            ' Checks cancellation after the slow capture and before any file is written.
            cancellationToken.ThrowIfCancellationRequested()

            ' The file write and the image decode run on the thread pool. Write failures are
            ' rethrown as InvalidOperationException with a friendly message that names the path.
            Return Await Task.Run(
                Function()
                    Try
                        ErrorMessageHelper.ExecuteWithFileLockRetry(
                            Sub() File.WriteAllBytes(outputPath, consolidatedBytes), 2, 250)
                    Catch ex As Exception
                        Throw New InvalidOperationException(
                            ErrorMessageHelper.FormatFriendlyMessage(ex, "画像ファイル保存", outputPath), ex)
                    End Try
                    ' The size is read from the encoded bytes, so it reports what the browser
                    ' actually produced rather than the clip that was requested.
                    Using msImage = New MemoryStream(consolidatedBytes)
                        Using sourceImage = Image.FromStream(msImage, False, False)
                            Return New Size(sourceImage.Width, sourceImage.Height)
                        End Using
                    End Using
                End Function,
                cancellationToken)
        End If

        ' 非常に長いページ: 各スライスを個別にキャプチャして結合する
        Dim slices = New List(Of Byte())()
        ' Slices are cut from the top. For totalHeight 25000 the clips are 12000, 12000 and 1000
        ' px tall, at offsets 0, 12000 and 24000.
        Dim offsetY = 0
        While offsetY < totalHeight
            cancellationToken.ThrowIfCancellationRequested()
            Dim sliceH = Math.Min(TileSliceHeight, totalHeight - offsetY)
            ' Slices are always captured as lossless PNG. The requested format and JPEG quality
            ' are applied only once, when the stitched image is saved.
            Dim sliceBytes = Await CaptureClipBytesAsync(
                core, 0, offsetY, preset.ViewportWidth, sliceH,
                ImageOutputFormat.Png, 100)
            slices.Add(sliceBytes)
            offsetY += sliceH
        End While

        ' Copies option values into locals for the background lambda.
        Dim format = options.OutputFormat
        Dim quality = options.GetSafeJpegQuality()
        Return Await Task.Run(
            Function() StitchTilesAndSave(slices, preset.ViewportWidth, totalHeight, outputPath, format, quality),
            cancellationToken)
    End Function

    ''' <summary>
    ''' 複数の画像バイト列を縦方向に結合して最終ファイルへ保存する。
    ''' </summary>
    Private Shared Function StitchTilesAndSave(
        tiles As List(Of Byte()),
        width As Integer,
        totalHeight As Integer,
        outputPath As String,
        format As ImageOutputFormat,
        jpegQuality As Integer) As Size
        ' The canvas covers the full stitched size, for example 1440 × 25000, in 32-bit ARGB.
        Using combined = New Bitmap(width, totalHeight, Imaging.PixelFormat.Format32bppArgb)
            Using g = Graphics.FromImage(combined)
                ' SourceCopy makes tile pixels replace the background exactly instead of blending
                ' with it.
                g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                ' A white fill means any rows the tiles do not reach stay white.
                g.Clear(Color.White)

                Dim destY = 0
                For Each tileBytes In tiles
                    Using ms = New MemoryStream(tileBytes)
                        Using tile = Image.FromStream(ms, False, False)
                            ' drawH keeps a tile from running past the canvas bottom. destY moves
                            ' down by the rows actually drawn, so the next tile starts right
                            ' below.
                            Dim drawH = Math.Min(tile.Height, totalHeight - destY)
                            If drawH > 0 Then
                                ' The destination rectangle always spans the full width. If a tile
                                ' is narrower than width, its pixels are scaled horizontally to
                                ' fill it.
                                g.DrawImage(
                                    tile,
                                    New Rectangle(0, destY, width, drawH),
                                    New Rectangle(0, 0, Math.Min(width, tile.Width), drawH),
                                    GraphicsUnit.Pixel)
                                destY += drawH
                            End If
                        End Using
                    End Using
                Next
            End Using

            ' Saved while the bitmap is still in scope. The returned size is the canvas size, not
            ' the sum of the tile sizes.
            SaveBitmapWithFormat(combined, outputPath, format, jpegQuality)
            Return New Size(combined.Width, combined.Height)
        End Using
    End Function

    ''' <summary>
    ''' デバイスプリセットに応じた User-Agent やモバイルエミュレーションを適用する。
    ''' </summary>
    Private Shared Async Function ApplyDeviceEmulationAsync(core As CoreWebView2, preset As DevicePreset) As Task
        ' The preset's user agent is sent with a fixed Accept-Language that prefers Japanese, then
        ' English.
        Dim userAgentJson = New JObject From {
            {"userAgent", preset.UserAgent},
            {"acceptLanguage", "ja-JP,ja;q=0.9,en-US;q=0.8,en;q=0.7"}
        }
        ' Unlike the touch step, a failure here propagates and fails the capture.
        Await core.CallDevToolsProtocolMethodAsync("Emulation.setUserAgentOverride",
                                                   userAgentJson.ToString(Newtonsoft.Json.Formatting.None))

        ' Touch emulation is optional: an error is ignored. Touch presets report 5 touch points,
        ' all others report 0.
        Try
            Dim touchJson = New JObject From {
                {"enabled", preset.HasTouch},
                {"maxTouchPoints", If(preset.HasTouch, 5, 0)}
            }
            Await core.CallDevToolsProtocolMethodAsync("Emulation.setTouchEmulationEnabled",
                                                       touchJson.ToString(Newtonsoft.Json.Formatting.None))
        Catch
        End Try

        ' A scale factor of 1 makes one CSS pixel equal one image pixel, so image widths match
        ' ViewportWidth. The screen size is set equal to the viewport.
        Dim metricsJson = New JObject From {
            {"width", preset.ViewportWidth},
            {"height", preset.ViewportHeight},
            {"deviceScaleFactor", 1},
            {"mobile", preset.IsMobile},
            {"screenWidth", preset.ViewportWidth},
            {"screenHeight", preset.ViewportHeight}
        }
        ' A failure in the metrics override propagates, since captures depend on it.
        Await core.CallDevToolsProtocolMethodAsync("Emulation.setDeviceMetricsOverride",
                                                   metricsJson.ToString(Newtonsoft.Json.Formatting.None))
    End Function

    ''' <summary>
    ''' URL へナビゲートし読み込み完了またはタイムアウトまで待つ。
    ''' </summary>
    Private Shared Async Function NavigateAndWaitAsync(core As CoreWebView2, url As String, timeoutSeconds As Integer, cancellationToken As CancellationToken) As Task
        ' Asynchronous continuations stop the awaiting code from running inline inside the event
        ' handler or the cancellation callback.
        Dim navigationTcs = New TaskCompletionSource(Of Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs)(
            TaskCreationOptions.RunContinuationsAsynchronously)
        Dim navigationHandler As EventHandler(Of Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs) =
            Sub(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs)
                ' The Try variants let the first outcome win, whether that is completion, timeout
                ' or cancellation. Later signals are ignored.
                navigationTcs.TrySetResult(e)
            End Sub

        ' The handler is attached before Navigate so a fast completion cannot be missed. Finally
        ' removes it even on errors.
        AddHandler core.NavigationCompleted, navigationHandler
        Try
            Using linkedSource = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                ' The linked source fires when the caller cancels or when the timeout elapses,
                ' whichever comes first.
                linkedSource.CancelAfter(TimeSpan.FromSeconds(timeoutSeconds))
                Using cancellationRegistration = linkedSource.Token.Register(
                    Sub() navigationTcs.TrySetCanceled())

                    core.Navigate(url)
                    Dim navResult As Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs
                    Try
                        navResult =
                            Await navigationTcs.Task
                    Catch ex As TaskCanceledException
                        Try
                            core.Stop()
                        Catch
                        End Try
                        If cancellationToken.IsCancellationRequested Then
                            Throw New OperationCanceledException(cancellationToken)
                        End If
                        Throw New TimeoutException($"ページの読み込みがタイムアウトしました（{timeoutSeconds}秒）：{url}")
                    End Try
                    ' The navigation completed but did not succeed. The message explains the cause
                    ' from the HTTP status or the network error status.
                    If Not navResult.IsSuccess Then
                        Throw New InvalidOperationException(
                            $"ページの読み込みに失敗しました（{FormatNavigationError(navResult)}）：{url}")
                    End If
                End Using
            End Using
        Finally
            RemoveHandler core.NavigationCompleted, navigationHandler
        End Try
    End Function

    ''' <summary>
    ''' 初期化完了とフォント読み込み完了を決定論的に待つ。
    ''' </summary>
    Private Shared Async Function WaitForDocumentAndFontsAsync(core As CoreWebView2, cancellationToken As CancellationToken) As Task
        ' Polls readyState up to 20 times with 150 ms pauses, about 3 seconds in all, then
        ' continues regardless. ExecuteScriptAsync returns JSON, so the value arrives as a quoted
        ' string, and a substring match is used instead of equality.
        For i = 0 To 19
            cancellationToken.ThrowIfCancellationRequested()
            Dim readyState As String = Await core.ExecuteScriptAsync("document.readyState")
            If readyState IsNot Nothing AndAlso readyState.IndexOf("complete", StringComparison.OrdinalIgnoreCase) >= 0 Then
                Exit For
            End If
            Await Task.Delay(150, cancellationToken)
        Next

        ' Races document.fonts.ready against a 3-second timer. It resolves immediately when the
        ' browser lacks the font-loading API.
        Const fontReadyScript As String =
            "(function(){ " &
            "if(!document.fonts || !document.fonts.ready) return 'ok'; " &
            "return Promise.race([" &
            "document.fonts.ready.then(function(){return 'ok';}), " &
            "new Promise(function(r){setTimeout(function(){r('timeout');}, 3000);})" &
            "]); " &
            "})()"
        ' Runtime.evaluate with awaitPromise makes the call return only after the promise settles.
        ' The result and any error are ignored, so slow or failing fonts never block the capture.
        Try
            Dim expressionJson = New JObject From {
                {"expression", fontReadyScript},
                {"awaitPromise", True},
                {"returnByValue", True}
            }
            Await core.CallDevToolsProtocolMethodAsync("Runtime.evaluate",
                                                       expressionJson.ToString(Newtonsoft.Json.Formatting.None))
        Catch
        End Try
    End Function

    ''' <summary>
    ''' 遅延ロード対策として必要に応じ段階的スクロールを実行する。
    ''' </summary>
    Private Shared Async Function TriggerLazyLoadScrollAsync(core As CoreWebView2, viewportHeight As Integer, cancellationToken As CancellationToken) As Task
        ' Switches natively lazy images to eager loading before scrolling. Script errors are
        ' swallowed.
        Try
            Await core.ExecuteScriptAsync(
                "(function(){ try { " &
                "document.querySelectorAll('img[loading=""lazy""]').forEach(function(img){ img.loading = 'eager'; }); " &
                "} catch(e){} return true; })()")
        Catch
        End Try

        ' Each step is 85% of the viewport height, but at least 400 px. A 900 px viewport scrolls
        ' 765 px per step; a 400 px viewport would give 340, which is raised to 400.
        Dim scrollStep = Math.Max(400, CInt(viewportHeight * 0.85))
        Dim y = 0
        ' The height is measured again on every step because loaded content can grow the page. The
        ' cap and MaxLazyScrollSteps bound the loop on endless feeds.
        For stepNo = 0 To MaxLazyScrollSteps - 1
            cancellationToken.ThrowIfCancellationRequested()
            Dim measuredHeight = Await GetJsDocumentHeightAsync(core)
            Dim cappedHeight = Math.Min(measuredHeight, MaxTotalCaptureHeight)
            ' Stops once the viewport's bottom edge reaches the capped height. A height of 0
            ' (unmeasurable) exits at once.
            If y + viewportHeight >= cappedHeight Then Exit For

            ' y never passes the last full viewport position. For a 2000 px page with a 900 px
            ' viewport: y goes 765, then min(1530, 1100) = 1100, and the next check sees 1100 +
            ' 900 ≥ 2000 and stops.
            y = Math.Min(y + scrollStep, Math.Max(0, cappedHeight - viewportHeight))
            ' Invariant culture keeps the number free of locale separators. The doubled braces are
            ' String.Format escapes for literal JavaScript braces.
            Await core.ExecuteScriptAsync(String.Format(Globalization.CultureInfo.InvariantCulture,
                                                        "window.scrollTo({{top: {0}, left: 0, behavior: 'instant'}});", y))
            Await Task.Delay(120, cancellationToken)
        Next

        ' Restores the scroll position to the top before the image wait and the height measurement
        ' that follow.
        Await core.ExecuteScriptAsync("window.scrollTo({top: 0, left: 0, behavior: 'instant'});")

        Try
            ' Waits until every image still loading fires load or error, for at most 5 seconds.
            ' Images already complete or without a source are skipped.
            Const imagesLoadedScript As String =
                "(function(){ var imgs = Array.prototype.slice.call(document.images).filter(function(i){ " &
                "return (i.currentSrc || i.src) && !i.complete; }); if (!imgs.length) return 'ok'; " &
                "return Promise.race([" &
                "Promise.all(imgs.map(function(i){ return new Promise(function(r){ i.addEventListener('load', r, {once:true}); i.addEventListener('error', r, {once:true}); }); })).then(function(){ return 'ok'; }), " &
                "new Promise(function(r){ setTimeout(function(){ r('timeout'); }, 5000); })" &
                "]); })()"
            Dim imgExpr = New JObject From {
                {"expression", imagesLoadedScript},
                {"awaitPromise", True},
                {"returnByValue", True}
            }
            Await core.CallDevToolsProtocolMethodAsync("Runtime.evaluate",
                                                       imgExpr.ToString(Newtonsoft.Json.Formatting.None))
        Catch
        End Try
        ' A short fixed settle delay after images finish; it honours cancellation.
        Await Task.Delay(250, cancellationToken)
    End Function

    ''' <summary>
    ''' 撮影対象の高さを計測する。
    ''' CDP のレイアウト計測値と JS 計測（document.documentElement.scrollHeight 等）の
    ''' 大きい方を採用し、いずれも取得できない場合は fallbackHeight を返す。
    ''' </summary>
    Private Shared Async Function MeasureFullPageHeightAsync(core As CoreWebView2, fallbackHeight As Integer) As Task(Of Integer)
        ' Prefers cssContentSize and falls back to contentSize. A failed or unparsable protocol
        ' call leaves this at 0 so the script measurement decides.
        Dim layoutMetricsHeight = 0
        Try
            Dim metricsJson = Await core.CallDevToolsProtocolMethodAsync("Page.getLayoutMetrics", "{}")
            If Not String.IsNullOrWhiteSpace(metricsJson) Then
                Dim metricsObj = JObject.Parse(metricsJson)
                Dim cssSize = metricsObj("cssContentSize")
                If cssSize IsNot Nothing AndAlso cssSize("height") IsNot Nothing Then
                    ' Rounding up keeps a fractional height from cropping the last row: 2400.4
                    ' becomes 2401.
                    layoutMetricsHeight = CInt(Math.Ceiling(cssSize("height").Value(Of Double)()))
                Else
                    Dim contentSize = metricsObj("contentSize")
                    If contentSize IsNot Nothing AndAlso contentSize("height") IsNot Nothing Then
                        layoutMetricsHeight = CInt(Math.Ceiling(contentSize("height").Value(Of Double)()))
                    End If
                End If
            End If
        Catch
        End Try

        Dim docHeight = Await GetJsDocumentHeightAsync(core)
        ' The larger of the two measurements wins. For example, layout 3000 and script 3100 give
        ' 3100. If both are 0, the viewport height passed as fallbackHeight is used.
        Dim resolved = Math.Max(layoutMetricsHeight, docHeight)
        If resolved <= 0 Then resolved = fallbackHeight
        Return resolved
    End Function

    ''' <summary>
    ''' JavaScript の計測値から最大文書高さを取得する。
    ''' </summary>
    Private Shared Async Function GetJsDocumentHeightAsync(core As CoreWebView2) As Task(Of Integer)
        Try
            ' Takes the largest of the scroll and offset heights of the root and body elements. A
            ' missing element counts as 0.
            Dim result As String = Await core.ExecuteScriptAsync(
                "Math.max(" &
                "(document.documentElement ? document.documentElement.scrollHeight : 0)," &
                "(document.documentElement ? document.documentElement.offsetHeight : 0)," &
                "(document.body ? document.body.scrollHeight : 0)," &
                "(document.body ? document.body.offsetHeight : 0))")
            Dim d = 0.0
            If result Is Nothing Then result = String.Empty
            ' Quotes are trimmed in case the value comes back as a JSON string. Invariant parsing
            ' avoids locale decimal separators, and the value is rounded up to whole pixels.
            If Double.TryParse(result.Trim(""""c), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then
                Return CInt(Math.Ceiling(d))
            End If
        Catch
        End Try
        ' Returns 0 for any failure. The lazy-scroll loop treats 0 as "stop now", and
        ' MeasureFullPageHeightAsync falls back to other values.
        Return 0
    End Function

    ''' <summary>
    ''' 指定矩形を CDP で切り抜いて Base64 からバイト配列へ変換する。
    ''' </summary>
    Private Shared Async Function CaptureClipBytesAsync(
        core As CoreWebView2,
        clipX As Integer,
        clipY As Integer,
        clipWidth As Integer,
        clipHeight As Integer,
        format As ImageOutputFormat,
        jpegQuality As Integer) As Task(Of Byte())
        ' The clip is given in CSS pixels at scale 1, and captureBeyondViewport lets it extend
        ' past the emulated viewport. This is what allows full-page and slice captures.
        Dim captureParameters = New JObject From {
            {"format", If(format = ImageOutputFormat.Jpg, "jpeg", "png")},
            {"fromSurface", True},
            {"captureBeyondViewport", True},
            {"clip", New JObject From {
                {"x", clipX},
                {"y", clipY},
                {"width", clipWidth},
                {"height", clipHeight},
                {"scale", 1}
            }}
        }
        ' Quality applies only to JPEG, so it is added only for that format.
        If format = ImageOutputFormat.Jpg Then
            captureParameters("quality") = jpegQuality
        End If

        ' The protocol returns JSON whose data field holds the image as Base64.
        Dim response = Await core.CallDevToolsProtocolMethodAsync("Page.captureScreenshot",
                                                                  captureParameters.ToString(Newtonsoft.Json.Formatting.None))
        If String.IsNullOrWhiteSpace(response) Then
            Throw New InvalidOperationException("WebView2 からスクリーンショットデータを取得できませんでした。")
        End If

        Dim dataToken = JObject.Parse(response)("data")
        ' An empty response and a missing data field each raise their own message, so the batch
        ' can tell the two apart.
        If dataToken Is Nothing Then
            Throw New InvalidOperationException("スクリーンショット応答に画像データが含まれていません。")
        End If

        Return Convert.FromBase64String(dataToken.Value(Of String)())
    End Function

    ''' <summary>
    ''' Bitmap を指定形式に応じて保存する。
    ''' </summary>
    Private Shared Sub SaveBitmapWithFormat(bmp As Bitmap, outputPath As String, format As ImageOutputFormat, jpegQuality As Integer)
        Try
            ErrorMessageHelper.ExecuteWithFileLockRetry(
                Sub()
                    ' PNG is saved directly. Every other format value takes the JPEG path.
                    If format = ImageOutputFormat.Png Then
                        bmp.Save(outputPath, Imaging.ImageFormat.Png)
                        Return
                    End If

                    ' The JPEG encoder is looked up so a quality parameter can be passed. If none
                    ' is found, the default JPEG quality is used.
                    Dim jpegEncoder = Imaging.ImageCodecInfo.GetImageEncoders().FirstOrDefault(
                        Function(c) c.FormatID = Imaging.ImageFormat.Jpeg.Guid)
                    If jpegEncoder Is Nothing Then
                        bmp.Save(outputPath, Imaging.ImageFormat.Jpeg)
                        Return
                    End If

                    Using jpegParameters = New Imaging.EncoderParameters(1)
                        jpegParameters.Param(0) = New Imaging.EncoderParameter(Imaging.Encoder.Quality, CLng(jpegQuality))
                        bmp.Save(outputPath, jpegEncoder, jpegParameters)
                    End Using
                End Sub, 2, 250)
        Catch ex As Exception
            ' Save failures become InvalidOperationException with a friendly message naming the
            ' path. The original exception is kept as the inner exception.
            Throw New InvalidOperationException(
                ErrorMessageHelper.FormatFriendlyMessage(ex, "結合画像ファイル保存", outputPath), ex)
        End Try
    End Sub

    ''' <summary>
    ''' ナビゲーション失敗時に例外メッセージへ載せる短い原因説明を生成する。
    ''' </summary>
    Private Shared Function FormatNavigationError(navResult As CoreWebView2NavigationCompletedEventArgs) As String
        ' A failure to read the status code leaves 0, which falls through to the network-level
        ' explanation.
        Dim statusCode = 0
        Try
            statusCode = navResult.HttpStatusCode
        Catch
        End Try

        ' Only statuses of 400 and above are explained as HTTP errors. For example, 503 reports a
        ' server-side error, 418 gets the generic server-error text, and 302 or 0 falls through to
        ' WebErrorStatus.
        If statusCode >= 400 Then
            Select Case statusCode
                Case 401, 407
                    Return $"HTTP {statusCode}：ID・パスワードによる認証が必要なページです"
                Case 403
                    Return "HTTP 403：アクセスが禁止されています。閲覧制限やIP制限の可能性があります"
                Case 404, 410
                    Return $"HTTP {statusCode}：ページが見つかりません。URLの誤りか、削除済みの可能性があります"
                Case Else
                    If statusCode >= 500 Then
                        Return $"HTTP {statusCode}：サーバー側でエラーが発生しています"
                    End If
                    Return $"HTTP {statusCode}：サーバーがエラーを返しました"
            End Select
        End If

        Return FormatWebErrorStatus(navResult.WebErrorStatus)
    End Function

    ''' <summary>
    ''' WebView2 の詳細なエラーコードをわかりやすい日本語メッセージへ変換する。
    ''' </summary>
    Private Shared Function FormatWebErrorStatus(status As CoreWebView2WebErrorStatus) As String
        ' Maps common network and certificate failures to short explanations. Any other status
        ' falls to Case Else, which includes the enum name.
        Select Case status
            Case CoreWebView2WebErrorStatus.Disconnected
                Return "オフライン状態です（インターネット接続を確認してください）"

            Case CoreWebView2WebErrorStatus.ServerUnreachable
                Return "サーバーへ到達できませんでした（オフラインまたはサーバー停止の可能性があります）"

            Case CoreWebView2WebErrorStatus.HostNameNotResolved
                Return "ドメイン名を解決できません（DNSエラー・オフラインまたはURL誤りの可能性があります）"

            Case CoreWebView2WebErrorStatus.Timeout
                Return "接続がタイムアウトしました"

            Case CoreWebView2WebErrorStatus.ConnectionAborted,
                 CoreWebView2WebErrorStatus.ConnectionReset,
                 CoreWebView2WebErrorStatus.CannotConnect
                Return "サーバーへ接続できませんでした"

            Case CoreWebView2WebErrorStatus.CertificateCommonNameIsIncorrect,
                 CoreWebView2WebErrorStatus.CertificateExpired,
                 CoreWebView2WebErrorStatus.CertificateRevoked,
                 CoreWebView2WebErrorStatus.CertificateIsInvalid
                Return "SSL証明書エラーが発生しました"

            Case CoreWebView2WebErrorStatus.ErrorHttpInvalidServerResponse
                Return "サーバーから無効なHTTP応答が返されました"

            Case CoreWebView2WebErrorStatus.ClientCertificateContainsErrors
                Return "クライアント証明書エラーが発生しました"

            Case CoreWebView2WebErrorStatus.OperationCanceled
                Return "読み込みが中断されました"

            Case CoreWebView2WebErrorStatus.RedirectFailed
                Return "転送先へのリダイレクトに失敗しました"

            Case CoreWebView2WebErrorStatus.ValidAuthenticationCredentialsRequired
                Return "ID・パスワードによる認証が必要なページです"

            Case CoreWebView2WebErrorStatus.ValidProxyAuthenticationRequired
                Return "プロキシの認証が必要です"

            Case CoreWebView2WebErrorStatus.UnexpectedError
                Return "予期しないエラーが発生しました"

            Case Else
                Return $"原因を特定できない読み込みエラーです。エラー種別：{status}"
        End Select
    End Function

    ''' <summary>
    ''' 進捗通知の生成を共通化する。
    ''' </summary>
    Private Shared Sub ReportProgress(progress As IProgress(Of CaptureProgressInfo), completed As Integer, total As Integer, taskItem As CaptureTask, message As String)
        ' Progress reporting is optional: a Nothing reporter skips every report.
        If progress Is Nothing Then Return
        progress.Report(New CaptureProgressInfo With {
            .CompletedCount = completed,
            .TotalCount = total,
            .CurrentTask = taskItem,
            .StatusMessage = message
        })
    End Sub

    ''' <summary>
    ''' 内部で生成した WebView2 とホストフォームを解放する。
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the first call releases anything. From then on, InitializeAsync refuses to rebuild.
        If _isDisposed Then Return
        _isDisposed = True
        ReleaseWebViewResources()
    End Sub

    ''' <summary>
    ''' WebView2 とホストフォームを解放しながら次回再生成に備える。
    ''' </summary>
    Private Sub ReleaseWebViewResources()
        ' The flag is cleared first, so even a partly failed release forces a full rebuild next
        ' time.
        _isInitialized = False

        Try
            If _webView IsNot Nothing Then
                If _webView.CoreWebView2 IsNot Nothing Then
                    ' Detaches the popup handler before the control is disposed.
                    RemoveHandler _webView.CoreWebView2.NewWindowRequested, AddressOf OnNewWindowRequested
                End If
                _webView.Dispose()
            End If
        Catch
        Finally
            ' The field is reset in Finally, so a throwing Dispose still leaves no stale
            ' reference.
            _webView = Nothing
        End Try

        Try
            If _hostForm IsNot Nothing Then
                ' The form is released in its own Try, so a failure with the view cannot skip it.
                ' Close runs before Dispose.
                _hostForm.Close()
                _hostForm.Dispose()
            End If
        Catch
        Finally
            _hostForm = Nothing
        End Try
    End Sub

End Class
End Namespace
