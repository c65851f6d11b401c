' Runs page screenshot capture from the ribbon form, either as a full batch over every URL and
' device or as a re-capture of the one focused grid row. Both paths check the inputs, the WebView2
' runtime and the output folder before anything else, then hand a task list to
' CaptureService.ExecuteBatchAsync. A fresh CancellationTokenSource and a UI-thread progress
' reporter are created for each run. The shared _isBusy flag, _tasks list, _cts and
' _captureService fields tie the runs to the rest of the form, and each run clears its busy state
' in a Finally block.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports PageCaptureDiffChecker.Models
Imports PageCaptureDiffChecker.Services
Imports WinForms = System.Windows.Forms

Partial Public Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "UI イベント"

    ''' <summary>
    ''' Async Sub is required for an event handler; exceptions raised inside the awaited function
    ''' are mostly caught there, so few reach this handler.
    ''' </summary>
    Private Async Sub bbiRecaptureSelected_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiRecaptureSelected.ItemClick
        Await RecaptureSelectedTaskAsync()
    End Sub

#End Region

#Region "一括撮影"

    ''' <summary>
    ''' Validation runs in a fixed order, and any failure returns before _tasks or the settings are
    ''' touched. The order is URLs, devices, WebView2 runtime, network, output versus baseline
    ''' folder, writability, then baseline existence.
    ''' </summary>
    Private Async Function StartCaptureAsync() As Task
        ' A second click while a capture or comparison is running does nothing.
        If _isBusy Then Return

        Dim options As CaptureOptions = BuildOptionsFromUi()
        If options.Urls.Count = 0 Then
            XtraMessageBox.Show(Me,
                                "先に対象URLを左欄に入力（またはリボンの「サイトマップ読込」から取得）してください。",
                                "対象URLが未入力です",
                                WinForms.MessageBoxButtons.OK,
                                WinForms.MessageBoxIcon.Information)
            txtUrls.Focus()
            Return
        End If

        If options.Devices.Count = 0 Then
            XtraMessageBox.Show(Me,
                                "撮影する画面幅（PC / タブレット / スマホ）を1つ以上選択してください。",
                                "設定確認",
                                WinForms.MessageBoxButtons.OK,
                                WinForms.MessageBoxIcon.Warning)
            Return
        End If

        ' The runtime check's message output is not used here; the user sees a fixed prompt
        ' instead.
        Dim runtimeMessage As String = String.Empty
        If Not CaptureService.IsWebView2RuntimeAvailable(runtimeMessage) Then
            Dim answer As DialogResult = XtraMessageBox.Show(Me,
                                                             "撮影には「Microsoft Edge WebView2 ランタイム」が必要です。" &
                                                             Environment.NewLine & "公式サイトのダウンロードページをブラウザで開きますか？",
                                                             "追加コンポーネントが必要です",
                                                             WinForms.MessageBoxButtons.YesNo,
                                                             WinForms.MessageBoxIcon.Warning)
            If answer = DialogResult.Yes Then
                OpenPathWithShell(WebView2DownloadUrl)
            End If
            Return
        End If

        ' The offline check runs only when at least one URL needs the external network, so a list
        ' with no such URLs can still be captured without a connection.
        If options.Urls.Any(Function(u) ErrorMessageHelper.RequiresExternalNetwork(u)) AndAlso
           Not ErrorMessageHelper.IsNetworkAvailable() Then
            XtraMessageBox.Show(Me,
                                "インターネットに接続されていません（オフライン状態です）。" &
                                Environment.NewLine & "Wi-Fi・LANケーブル接続やプロキシ設定を確認してから、もう一度撮影を開始してください。",
                                "オフラインエラー",
                                WinForms.MessageBoxButtons.OK,
                                WinForms.MessageBoxIcon.Warning)
            SetStatusText("オフライン状態のため一括撮影を開始できませんでした。")
            Return
        End If

        ' Capturing into the baseline folder would overwrite the before images used for the diff.
        ' The user is offered a new folder instead, and declining cancels the run.
        If Not String.IsNullOrWhiteSpace(options.BaselineFolder) AndAlso
           IsSameFolderPath(options.OutputFolder, options.BaselineFolder) Then
            Dim newOutputFolder As String = BuildNewCaptureFolderPath(options.OutputFolder)
            Dim answer As DialogResult = XtraMessageBox.Show(Me,
                                                             "保存先フォルダと基準フォルダ（更新前）が同じです。" &
                                                             Environment.NewLine & "このまま撮影すると更新前の画像が上書きされ、正しく差分チェックできません。" &
                                                             Environment.NewLine & Environment.NewLine &
                                                             "保存先を次の新しいフォルダに変更して撮影しますか？" &
                                                             Environment.NewLine & newOutputFolder,
                                                             "保存先フォルダの確認",
                                                             WinForms.MessageBoxButtons.YesNo,
                                                             WinForms.MessageBoxIcon.Warning)
            If answer <> DialogResult.Yes Then
                Return
            End If

            ' Both the form field and the options are updated, so later runs keep the new folder
            ' and this run writes to it.
            _outputFolder = newOutputFolder
            options.OutputFolder = newOutputFolder
        End If

        ' The writability check comes after any folder switch above, so it tests the folder that
        ' will actually be used.
        Dim outputFolderError As String = String.Empty
        If Not ErrorMessageHelper.TryEnsureDirectoryWritable(options.OutputFolder, outputFolderError) Then
            XtraMessageBox.Show(Me,
                                outputFolderError,
                                "保存先フォルダエラー",
                                WinForms.MessageBoxButtons.OK,
                                WinForms.MessageBoxIcon.Error)
            Return
        End If

        If Not String.IsNullOrWhiteSpace(options.BaselineFolder) AndAlso
           Not Directory.Exists(options.BaselineFolder) Then
            XtraMessageBox.Show(Me,
                                "指定された基準フォルダ（更新前）が見つかりません。移動・削除されていないかパスをご確認ください。",
                                "設定確認",
                                WinForms.MessageBoxButtons.OK,
                                WinForms.MessageBoxIcon.Warning)
            txtBaselineFolder.Focus()
            Return
        End If

        ' Settings are saved only once every check has passed, so rejected input is never
        ' persisted.
        SaveCurrentUserSettings()

        ' Results from the previous run are discarded, together with their previews, before the
        ' new tasks are built.
        _tasks.Clear()
        ClearPreviewPanels()

        ' The lookup ignores case. If two devices share a code, the later one wins in the map, but
        ' the loop below still creates a task for each entry.
        Dim deviceMap As New Dictionary(Of String, DevicePreset)(StringComparer.OrdinalIgnoreCase)
        For Each device In options.Devices
            deviceMap(device.Code) = device
        Next

        Dim extension As String = options.GetFileExtension()
        ' TaskId starts at 1 and counts up across all URL and device pairs.
        Dim counter As Integer = 1

        ' URLs form the outer loop, so tasks are grouped by URL. For example, 2 URLs with PC and
        ' SP give ids 1 for url1/PC, 2 for url1/SP, 3 for url2/PC and 4 for url2/SP.
        For Each url In options.Urls
            For Each device In options.Devices
                ' The file name comes only from the URL, the device code and the extension. The
                ' same page and device therefore always map to the same file, which lets outputs
                ' line up with baseline images.
                Dim fileName As String = SitemapService.BuildDeterministicFileName(url, device.Code, extension)
                Dim newTask As New CaptureTask() With {
                    .TaskId = counter,
                    .Url = url,
                    .DeviceCode = device.Code,
                    .DeviceName = device.DisplayName,
                    .DeviceShortLabel = device.ShortLabel,
                    .ViewportWidth = device.ViewportWidth,
                    .FileName = fileName,
                    .OutputImagePath = Path.Combine(options.OutputFolder, fileName),
                    .Status = CaptureTaskStatus.Pending
                }
                _tasks.Add(newTask)
                counter += 1
            Next
        Next

        UpdateKpiAndTabs()
        SetBusyState(True, $"一括撮影を開始します（全 {_tasks.Count}件）...")
        ' Math.Max keeps the progress maximum at least 1, even though URLs and devices are both
        ' non-empty at this point.
        SetProgressValue(0, Math.Max(1, _tasks.Count), True)

        ' The token source is disposed in Finally, so each run gets its own. The service instance
        ' is created lazily and reused.
        _cts = New CancellationTokenSource()
        If _captureService Is Nothing Then
            _captureService = New CaptureService()
        End If

        ' Progress(Of T) captures the UI synchronization context when it is built here, so
        ' HandleCaptureProgressChanged runs on the UI thread.
        Dim progressReporter As New Progress(Of CaptureProgressInfo)(AddressOf HandleCaptureProgressChanged)

        Try
            Await _captureService.ExecuteBatchAsync(_tasks,
                                                   deviceMap,
                                                   options,
                                                   progressReporter,
                                                   _cts.Token)

            ' The batch updates task objects in place, so the grid sort, selection and KPIs are
            ' refreshed afterwards.
            RefreshGridSortingAndSelection()
            UpdateKpiAndTabs()

            Dim successCount As Integer = _tasks.AsEnumerable().Count(Function(t) t.Status = CaptureTaskStatus.Completed)
            ' Only tasks that have a baseline and at least one differing pixel count as
            ' differences. Tasks without a baseline are never counted here.
            Dim diffCount As Integer = _tasks.AsEnumerable().Count(Function(t) t.HasBaseline AndAlso t.DiffPixelCount > 0L)
            Dim failedCount As Integer = _tasks.AsEnumerable().Count(Function(t) t.Status = CaptureTaskStatus.Failed)
            Dim cancelledCount As Integer = _tasks.AsEnumerable().Count(Function(t) t.Status = CaptureTaskStatus.Cancelled)

            ' A batch can end normally with some tasks marked Cancelled. In that case the cancel
            ' summary is shown instead of the error count.
            If cancelledCount > 0 Then
                SetStatusText($"キャンセルしました（完了: {successCount}件 / 差分: {diffCount}件）")
            Else
                SetStatusText($"完了（撮影: {successCount}件 / 差分あり: {diffCount}件 / エラー: {failedCount}件）")
            End If
        Catch ex As OperationCanceledException
            ' Tasks still pending when cancellation surfaces as an exception are marked Cancelled,
            ' so the KPIs and tabs reflect them.
            MarkUnfinishedTasksCancelled(_tasks)
            UpdateKpiAndTabs()
            SetStatusText("処理をキャンセルしました。")
        Catch ex As Exception
            ' A message that already contains the 対処： marker is shown as it is; any other
            ' exception is reworded with the operation name and output folder.
            Dim message = If(ex.Message.Contains("対処："),
                             ex.Message,
                             ErrorMessageHelper.FormatFriendlyMessage(ex, "一括撮影処理", options.OutputFolder))
            SetStatusText("撮影処理中にエラーが発生しました。")
            XtraMessageBox.Show(Me,
                                message,
                                "撮影エラー",
                                WinForms.MessageBoxButtons.OK,
                                WinForms.MessageBoxIcon.Error)
        Finally
            ' Passing the current caption ends the busy state without overwriting the summary just
            ' set.
            SetBusyState(False, bsiStatus.Caption)
            DisposeCancellationSource()
            UpdateActionButtonsAvailability()
        End Try
    End Function

#End Region

#Region "選択行の再撮影"

    ''' <summary>
    ''' Re-captures one row by running the batch service with a one-item list. The image is written
    ''' back to the row's existing folder and file, with the same validation pattern as the full
    ''' batch.
    ''' </summary>
    Private Async Function RecaptureSelectedTaskAsync() As Task
        If _isBusy Then Return

        ' Returns silently when no row is focused or the focused row is not a CaptureTask.
        Dim selectedTask As CaptureTask = TryCast(gvResults.GetFocusedRow(), CaptureTask)
        If selectedTask Is Nothing Then Return

        Dim capturableUrl = String.Empty
        If Not TryGetCapturableUrl(selectedTask, capturableUrl) Then
            XtraMessageBox.Show(Me,
                                "この行には再撮影できるURLがありません。" & Environment.NewLine &
                                "（フォルダから読み込んだ画像の行は、撮影元のURLが分からないため再撮影できません）",
                                "再撮影不可",
                                WinForms.MessageBoxButtons.OK,
                                WinForms.MessageBoxIcon.Information)
            Return
        End If

        Dim runtimeMessage As String = String.Empty
        If Not CaptureService.IsWebView2RuntimeAvailable(runtimeMessage) Then
            Dim answer As DialogResult = XtraMessageBox.Show(Me,
                                                             "撮影には「Microsoft Edge WebView2 ランタイム」が必要です。" & Environment.NewLine &
                                                             "公式サイトのダウンロードページをブラウザで開きますか？",
                                                             "追加コンポーネントが必要です",
                                                             WinForms.MessageBoxButtons.YesNo,
                                                             WinForms.MessageBoxIcon.Warning)
            If answer = DialogResult.Yes Then
                OpenPathWithShell(WebView2DownloadUrl)
            End If
            Return
        End If

        ' The options start from the current UI, but the output folder is replaced by the folder
        ' of the row's existing image, so the new shot replaces it in place.
        Dim options As CaptureOptions = BuildOptionsFromUi()

        If Not String.IsNullOrWhiteSpace(selectedTask.OutputImagePath) Then
            Dim taskFolder = Path.GetDirectoryName(selectedTask.OutputImagePath)
            If Not String.IsNullOrWhiteSpace(taskFolder) Then
                options.OutputFolder = taskFolder
            End If
        End If

        ' Unlike the batch, no alternative folder is offered here, because the row's file path is
        ' fixed. The user is told to run a new batch instead.
        If Not String.IsNullOrWhiteSpace(options.BaselineFolder) AndAlso
           IsSameFolderPath(options.OutputFolder, options.BaselineFolder) Then
            XtraMessageBox.Show(Me,
                                "この行の画像は基準フォルダ（更新前）の中に保存されているため、再撮影すると更新前の画像が上書きされます。" &
                                Environment.NewLine &
                                "リボンの「詳細設定」から基準フォルダとは別の保存先を指定して、一括撮影からやり直してください。",
                                "再撮影できません",
                                WinForms.MessageBoxButtons.OK,
                                WinForms.MessageBoxIcon.Warning)
            Return
        End If

        Dim outputFolderError As String = String.Empty
        If Not ErrorMessageHelper.TryEnsureDirectoryWritable(options.OutputFolder, outputFolderError) Then
            XtraMessageBox.Show(Me,
                                outputFolderError,
                                "保存先フォルダエラー",
                                WinForms.MessageBoxButtons.OK,
                                WinForms.MessageBoxIcon.Error)
            Return
        End If

        ' The device code is resolved to a preset, then written back to the task, so the task's
        ' code matches the map key exactly.
        Dim preset As DevicePreset = ResolvePresetByCode(selectedTask.DeviceCode)

        Dim deviceMap As New Dictionary(Of String, DevicePreset)(StringComparer.OrdinalIgnoreCase) From {
            {preset.Code, preset}
        }

        selectedTask.DeviceCode = preset.Code
        ' The file name and path are filled in only when empty. Rows that already have them keep
        ' their paths, and the file there is overwritten.
        If String.IsNullOrWhiteSpace(selectedTask.FileName) Then
            selectedTask.FileName = SitemapService.BuildDeterministicFileName(capturableUrl, preset.Code, options.GetFileExtension())
        End If
        If String.IsNullOrWhiteSpace(selectedTask.OutputImagePath) Then
            selectedTask.OutputImagePath = Path.Combine(options.OutputFolder, selectedTask.FileName)
        End If
        ' The task is reset to Pending, with its error and diff data cleared, so stale results do
        ' not survive a failed or cancelled re-capture.
        selectedTask.Status = CaptureTaskStatus.Pending
        selectedTask.ErrorMessage = String.Empty
        selectedTask.ClearDiffInfo()

        Dim singleBatch As New List(Of CaptureTask) From {selectedTask}

        SetBusyState(True, $"選択行を再撮影しています：[{preset.ShortLabel}] {selectedTask.Url}")
        SetProgressValue(0, 1, True)
        _cts = New CancellationTokenSource()
        If _captureService Is Nothing Then
            _captureService = New CaptureService()
        End If

        Dim progressReporter As New Progress(Of CaptureProgressInfo)(AddressOf HandleCaptureProgressChanged)

        Try
            Await _captureService.ExecuteBatchAsync(singleBatch,
                                                   deviceMap,
                                                   options,
                                                   progressReporter,
                                                   _cts.Token)

            ' The task was changed in place, so the grid data is refreshed and the preview
            ' reloaded for the same object.
            gvResults.RefreshData()
            UpdateKpiAndTabs()
            LoadPreviewForTask(selectedTask)

            ' The status line follows the task's final status. Anything other than Completed or
            ' Cancelled is reported as a failure with the task's error message.
            If selectedTask.Status = CaptureTaskStatus.Completed Then
                SetStatusText($"再撮影完了：[{preset.ShortLabel}] {selectedTask.Url}（差分率: {selectedTask.DiffRateDisplay}）")
            ElseIf selectedTask.Status = CaptureTaskStatus.Cancelled Then
                SetStatusText("再撮影をキャンセルしました。")
            Else
                SetStatusText("再撮影に失敗しました：" & selectedTask.ErrorMessage)
            End If
        Catch ex As OperationCanceledException
            ' Leaves the row Cancelled rather than Pending if cancellation is thrown.
            MarkUnfinishedTasksCancelled(singleBatch)
            UpdateKpiAndTabs()
            SetStatusText("再撮影をキャンセルしました。")
        Catch ex As Exception
            Dim message = If(ex.Message.Contains("対処："),
                             ex.Message,
                             ErrorMessageHelper.FormatFriendlyMessage(ex, "選択行の再撮影", selectedTask.Url))
            SetStatusText("再撮影中にエラーが発生しました。")
            XtraMessageBox.Show(Me,
                                message,
                                "再撮影エラー",
                                WinForms.MessageBoxButtons.OK,
                                WinForms.MessageBoxIcon.Error)
        Finally
            SetBusyState(False, bsiStatus.Caption)
            DisposeCancellationSource()
            UpdateActionButtonsAvailability()
        End Try
    End Function

#End Region

    ''' <summary>一括撮影・再撮影の進捗通知（UI スレッド）。差分比較のみの進捗表示と同じ。</summary>
    Private Sub HandleCaptureProgressChanged(info As CaptureProgressInfo)
        ' The completed count is clamped to between 0 and the total, and the maximum to at least
        ' 1. For example, completed 7 of total 5 shows 5/5, and total 0 shows 0/1.
        SetProgressValue(Math.Min(info.TotalCount, Math.Max(0, info.CompletedCount)), Math.Max(1, info.TotalCount), True)
        ' Progress callbacks that arrive after the busy state has been cleared leave the status
        ' text unchanged, so the final summary is kept.
        If _isBusy Then
            SetStatusText(info.StatusMessage)
        End If
        UpdateKpiAndTabs()
    End Sub

End Class
