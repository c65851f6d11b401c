' Handles the ribbon buttons for capture, compare-only, sitemap loading and HTML gallery
' generation. Gallery generation and sitemap loading share one pattern: return at once while
' _isBusy is set, validate input, set busy state and progress, create _cts, await the work, then
' in Finally reset progress, clear busy state and dispose the token source. Sitemap loading merges
' fetched URLs into txtUrls without duplicates and keeps the existing order. Gallery generation
' runs on a thread-pool task over a copy of _tasks and then offers to open the produced file.
Imports System.IO
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports PageCaptureDiffChecker.Models
Imports PageCaptureDiffChecker.Services

Partial Public Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "HTMLギャラリー生成"

    ' HTMLギャラリー生成
    Private Async Function GenerateGalleryAsync() As Task

        ' 処理中は多重実行を防止
        If _isBusy Then Return

        ' 保存先フォルダの検証
        Dim outputFolder As String = If(_outputFolder, String.Empty).Trim()

        ' The value is trimmed first, and a null _outputFolder becomes an empty string through If,
        ' so both null and blank settings stop here.
        If String.IsNullOrWhiteSpace(outputFolder) Then
            XtraMessageBox.Show(Me, "保存先フォルダが指定されていません。リボンの「詳細設定」から保存先を指定してください。",
                                "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' 現在のタスク一覧を渡す（画面の並び＝納品順を維持）
        ' 処理中に一覧が変わっても影響しないよう、リストを複製してスナップショットを作る
        Dim tasksSnapshot As List(Of CaptureTask) = _tasks.ToList()

        ' UI 初期化（ローカルファイル処理でも他の処理と統一した状態表示にする）
        SetBusyState(True, "納品確認用HTML一覧ギャラリーを生成しています...")
        SetProgressValue(0, 1, False)

        ' 新しい CancellationTokenSource を作成
        _cts = New Threading.CancellationTokenSource()
        ' Passing the token to Task.Run only stops the work if it is cancelled before it starts.
        ' GenerateGalleryHtml does not receive the token, so it cannot be cancelled once it is running.
        Dim token As Threading.CancellationToken = _cts.Token

        ' キャプチャ結果 HTML 生成
        Dim outputPath As String = String.Empty

        ' The lambda reads only the local snapshot and trimmed folder, so the background thread
        ' does not touch form fields that the UI may change.
        Try
            ' 実処理を別タスクで実行（UI ブロックしない）
            outputPath = Await Task.Run(
                Function() As String
                    Return GalleryReportService.GenerateGalleryHtml(tasksSnapshot, outputFolder)
                End Function,
                token
            )

            ' This is reached only when GenerateGalleryHtml returns without throwing.
            SetStatusText("HTMLギャラリーを生成しました。")

        Catch canceledEx As OperationCanceledException
            ' Clearing outputPath makes the open-in-browser prompt after the Try block be skipped.
            outputPath = String.Empty
            SetStatusText("HTMLギャラリーの生成をキャンセルしました。")

        Catch ex As Exception
            outputPath = String.Empty
            SetStatusText("HTMLギャラリーの生成に失敗しました。")

            ' 事前に作成済みの友好的なメッセージがある場合はそのまま利用（二重整形を防ぐ）
            Dim detailedMessage As String = If(ex.Message.Contains("対処："),
                ex.Message,
                ErrorMessageHelper.FormatFriendlyMessage(ex, "HTMLギャラリー生成", outputFolder))
            XtraMessageBox.Show(Me, detailedMessage, "ギャラリー生成エラー",
                MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' UI を通常状態へ復帰（進捗表示をリセットし、各種操作ボタンを再有効化する）
            SetProgressValue(0, 100, True)
            ' Passing the current caption keeps the status text set in Try or Catch instead of
            ' replacing it.
            SetBusyState(False, bsiStatus.Caption)
            DisposeCancellationSource()
            ' 読込状態に応じて操作ボタンの有効・無効を更新する
            UpdateActionButtonsAvailability()
        End Try

        ' 成功時のみ確認ダイアログを表示
        If Not String.IsNullOrEmpty(outputPath) AndAlso
           XtraMessageBox.Show(Me, "納品確認用HTML一覧ギャラリーを作成しました。" & Environment.NewLine & outputPath & Environment.NewLine & Environment.NewLine & "今すぐブラウザで開きますか？",
                               "ギャラリー生成完了", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = System.Windows.Forms.DialogResult.Yes Then
            ' This runs only on success and only when the user answers Yes, after Finally has
            ' already restored the UI.
            OpenPathWithShell(outputPath)
        End If
    End Function

#End Region

#Region "スタートボタンのイベントハンドラー"

    ''' <summary>
    ''' Each ribbon handler is an Async Sub that only awaits one Task-returning method, where the
    ''' busy check and error handling are done.
    ''' </summary>
    Private Async Sub bbiStart_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles bbiStart.ItemClick

        ' リボン上のスタートボタンでキャプチャを開始
        Await StartCaptureAsync()

    End Sub

#End Region

#Region "比較のみボタンのイベントハンドラー"

    Private Async Sub bbiCompareOnly_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles bbiCompareOnly.ItemClick

        ' リボン上の「比較のみ」ボタンで開始
        Await ExecuteCompareOnlyAsync()

    End Sub

#End Region

#Region "サイトマップ読込ボタンのイベントハンドラー"

    Private Async Sub bbiLoadSitemap_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiLoadSitemap.ItemClick
        Await LoadSitemapFromDialogAsync()
    End Sub

#End Region

#Region "HTMLギャラリー生成作成ボタンのイベントハンドラー"

    Private Async Sub bbiGenerateGallery_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiGenerateGallery.ItemClick
        Await GenerateGalleryAsync()
    End Sub

#End Region

    ''' <summary>
    ''' Shows the sitemap dialog prefilled with the last URL, refuses network sources while offline,
    ''' loads URLs with cancellation and appends only new ones to txtUrls.
    ''' </summary>
    Private Async Function LoadSitemapFromDialogAsync() As Task

        If _isBusy Then
            Return
        End If

        Dim input As String = String.Empty

        ' モードレスにせずモーダルダイアログで取得
        Using dlg As New SitemapInputDialog()
            dlg.SitemapUrl = _lastSitemapUrl
            ' Cancelling the dialog leaves _lastSitemapUrl unchanged.
            If dlg.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then
                Return
            End If
            input = dlg.SitemapUrl
        End Using

        If String.IsNullOrWhiteSpace(input) Then
            Return
        End If

        ' The input is remembered before loading, so the next dialog reopens with it even if this
        ' load fails.
        _lastSitemapUrl = input

        ' オフライン状態なら外部ネット通信を伴う読込は事前に止め、再接続を促して
        ' 後段の通信エラーに入らない。file:// の入力ファイルは通信を伴わないため
        ' ネットワークの有無に関わらず処理を続行する
        Dim normalizedUrl As String = String.Empty
        ' If normalization fails, the offline check is skipped and the raw input goes on to
        ' LoadUrlsFromSitemapAsync, whose errors reach the Catch below.
        If SitemapService.TryNormalizeUrl(input, normalizedUrl) _
           AndAlso ErrorMessageHelper.RequiresExternalNetwork(normalizedUrl) _
           AndAlso Not ErrorMessageHelper.IsNetworkAvailable() Then
            XtraMessageBox.Show(Me,
                "インターネットに接続されていません（オフライン状態です）。" & Environment.NewLine &
                "Wi-Fi・LANケーブル接続やプロキシ設定を確認してから、もう一度「サイトマップ読込」を実行してください。",
                "オフラインエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            SetStatusText("オフライン状態のためサイトマップを取得できませんでした。")
            Return
        End If

        ' 読込前に現在の入力設定を保存しておく
        SaveCurrentUserSettings()

        SetBusyState(True, "サイトマップを読み込んでいます...")
        SetProgressValue(0, 100, False)
        ' Unlike gallery generation, this token is passed into the load itself, so cancellation
        ' can happen mid-load.
        _cts = New Threading.CancellationTokenSource()

        ' LoadUrlsFromSitemapAsync fills this list, so child sitemaps that fail are reported
        ' without aborting the whole load.
        Dim subLoadFailures As New List(Of String)()

        Try

            Dim urls As List(Of String) =
                Await SitemapService.LoadUrlsFromSitemapAsync(input, _cts.Token, 3, 2000, subLoadFailures)

            ' With no URLs the text box is left untouched; Return still runs Finally, so the UI is
            ' restored.
            If urls.Count = 0 Then
                Dim noUrlMessage As String = "サイトマップから有効なURLを取得できませんでした。"
                If subLoadFailures.Count > 0 Then
                    noUrlMessage &= Environment.NewLine & Environment.NewLine & BuildSkippedSitemapNote(subLoadFailures)
                End If
                XtraMessageBox.Show(Me, noUrlMessage, "読込結果", MessageBoxButtons.OK, MessageBoxIcon.Information)
                SetStatusText("サイトマップからURLを取得できませんでした。")
                Return
            End If

            ' 既存URLを保持しつつ新規分を追加入力。差分はパース後の完全一致で判定する
            Dim existingLines As List(Of String) =
                New List(Of String)(SitemapService.ParseUrlLines(txtUrls.Text))
            ' The ordinal set is seeded with the existing lines, and Add returns False for
            ' duplicates of existing lines and within urls. Example: existing a,b and urls b,c,c
            ' give addedCount 1 and a total of 3, while the status still reports 3 fetched.
            Dim existingSet As New HashSet(Of String)(existingLines, StringComparer.Ordinal)
            Dim addedCount As Integer = 0
            For Each url In urls
                If existingSet.Add(url) Then
                    existingLines.Add(url)
                    addedCount += 1
                End If
            Next
            ' The box is rewritten from the parsed list, so its content becomes the parsed lines
            ' plus the additions, joined by newlines.
            txtUrls.Text = String.Join(Environment.NewLine, existingLines)
            UpdateUrlCountLabel()

            Dim statusMessage As String =
                $"サイトマップから {urls.Count:N0}件取得しました（新規追加 {addedCount:N0}件 / 合計 {existingLines.Count:N0}件）。"

            If subLoadFailures.Count > 0 Then
                ' On partial success the added URLs are kept, and both the status bar and a
                ' warning dialog report the skipped count.
                SetStatusText(statusMessage & $" ※一部スキップ {subLoadFailures.Count:N0}件")
                XtraMessageBox.Show(Me,
                    "一部の子サイトマップを読み込めなかったため、読み込めた分のURLだけを追加しました。" & Environment.NewLine &
                    Environment.NewLine &
                    BuildSkippedSitemapNote(subLoadFailures),
                    "サイトマップ読込（一部スキップ）", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                SetStatusText(statusMessage)
            End If

        Catch canceledEx As OperationCanceledException

            ' Cancellation only updates the status text; no dialog is shown.
            SetStatusText("サイトマップの読み込みをキャンセルしました。")

        Catch ex As Exception
            SetStatusText("サイトマップの読み込みに失敗しました。")
            Dim detailedMessage As String = If(ex.Message.Contains("対処："),
                ex.Message,
                ErrorMessageHelper.FormatFriendlyMessage(ex, "サイトマップ読込", input))
            XtraMessageBox.Show(Me, detailedMessage, "サイトマップ読込エラー",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetProgressValue(0, 100, True)
            ' As in gallery generation, the caption set above is kept while busy state is cleared.
            SetBusyState(False, bsiStatus.Caption)
            DisposeCancellationSource()
        End Try

    End Function

End Class
