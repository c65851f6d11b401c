' Adds a compare-only action to the main form that checks the saved images in the output folder
' against a baseline folder without capturing anything. It first validates both folders, requires
' that they differ, and requires that the output folder is writable. If the current task list does
' not already describe that output folder, it rebuilds the list from the folder. It then clears
' old diff results and runs ImageDiffService with progress reporting and a cancellation source.
' The _isBusy, _tasks and _cts state is shared with the rest of the form, and the Finally block
' always returns the form to idle.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports PageCaptureDiffChecker.Models
Imports PageCaptureDiffChecker.Services

Partial Public Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Returns at once while another operation is busy, so two runs never share _tasks or _cts.
    ''' </summary>
    Private Async Function ExecuteCompareOnlyAsync() As Task
        If _isBusy Then Return

        ' -----------------------------------------------------------------------------------
        ' 保存先フォルダ〜比較一連の流れでは、キャプチャ機能は一切動きません。
        ' ・ユーザーは左欄で指定した「基準フォルダ」と、リボン「詳細設定」で指定した「保存先フォルダ」の
        '   2つから画像を選び、それらを比較するだけです。
        ' -----------------------------------------------------------------------------------
        Dim actualSaveFolder = If(_outputFolder, String.Empty).Trim()
        Dim baselineFolder = If(txtBaselineFolder.Text, String.Empty).Trim()

        ' 保存先フォルダは必須。事前にリボン「詳細設定」で指定しておく必要があります。
        If String.IsNullOrWhiteSpace(actualSaveFolder) OrElse Not Directory.Exists(actualSaveFolder) Then
            XtraMessageBox.Show(
                Me,
                "保存先フォルダ（更新後画像があるフォルダ）が見つかりません。リボンの「詳細設定」から保存先を指定してください。",
                "フォルダ確認",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Return
        End If

        ' 左欄の「基準フォルダ」が必須。未指定時は比較ボタンでも要求する。
        If String.IsNullOrWhiteSpace(baselineFolder) OrElse Not Directory.Exists(baselineFolder) Then
            XtraMessageBox.Show(
                Me,
                "左欄の「基準フォルダ（比較時のみ）」に更新前画像があるフォルダを指定してください。",
                "フォルダ確認",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            txtBaselineFolder.Focus()
            Return
        End If

        ' -----------------------------------------------------------------------------------
        ' 基準フォルダが保存先フォルダと同じではないことをチェック。
        ' 保存先（更新後）と同じフォルダを基準にすると、同じ画像同士が比較されてしまうため、
        ' 呼び出し時に警告を出して中止する。
        ' -----------------------------------------------------------------------------------
        If IsSameFolderPath(actualSaveFolder, baselineFolder) Then
            XtraMessageBox.Show(
                Me,
                "保存先フォルダ（更新後）と基準フォルダ（更新前）が同じため、比較できません。" & Environment.NewLine &
                "更新後の画像があるフォルダと、更新前の画像があるフォルダを別々に指定してください。",
                "フォルダ確認",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Return
        End If

        Dim permissionError = String.Empty
        If Not ErrorMessageHelper.TryEnsureDirectoryWritable(actualSaveFolder, permissionError) Then
            XtraMessageBox.Show(Me, permissionError, "保存先フォルダ権限エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        SaveCurrentUserSettings()

        ' The list is rebuilt when no task is Completed, or when any task has no output path or
        ' one outside the output folder. An empty list also triggers a rebuild, because Any
        ' returns False. Example: three completed tasks where one image lives in another folder
        ' still cause a reload.
        If Not _tasks.Any(Function(task) task.Status = CaptureTaskStatus.Completed) OrElse Not _tasks.All(Function(task) Not String.IsNullOrEmpty(task.OutputImagePath) AndAlso IsSameFolderPath(Path.GetDirectoryName(task.OutputImagePath), actualSaveFolder)) Then
            Try
                PopulateTasksFromExistingFolder(actualSaveFolder)
            Catch ex As Exception
                XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "画像フォルダ読込", actualSaveFolder), "読込エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try
        End If

        ' Reaching here with no tasks means the rebuild found nothing to compare.
        If _tasks.Count = 0 Then
            XtraMessageBox.Show(Me, "保存先フォルダ内に比較対象の PNG / JPG 画像が見つかりませんでした。", "対象なし", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Clears earlier diff data so results from a previous run cannot mix into this one.
        For Each task In _tasks
            task.ClearDiffInfo()
        Next

        Dim tolerance = _colorTolerance
        SetBusyState(True, "基準フォルダとの差分チェックを開始します...")
        ' Math.Max keeps the progress maximum at 1 or more, so the bar never gets a zero range.
        SetProgressValue(0, Math.Max(1, _tasks.Count), True)
        _cts = New CancellationTokenSource()
        Dim progress = New Progress(Of CaptureProgressInfo)(
            Sub(info)
                ' Progress(Of T) runs this callback on the UI context it was created on, so the
                ' controls can be updated here. The value is clamped into the range 0 to
                ' TotalCount; for example, CompletedCount 12 with TotalCount 10 shows 10.
                SetProgressValue(Math.Min(info.TotalCount, Math.Max(0, info.CompletedCount)), Math.Max(1, info.TotalCount), True)
                ' Reports are posted asynchronously, so one may arrive after the run ends. This
                ' check stops such a late report from overwriting the final status.
                If _isBusy Then
                    SetStatusText(info.StatusMessage)
                End If
                UpdateKpiAndTabs()
            End Sub)

        Try
            Await ImageDiffService.CompareTasksAsync(_tasks, baselineFolder, actualSaveFolder, tolerance, False, progress, _cts.Token)
            RefreshGridSortingAndSelection()
            UpdateKpiAndTabs()
            Dim successCount = _tasks.AsEnumerable().Count(Function(item) item.Status = CaptureTaskStatus.Completed)
            ' A task counts as having a difference only if it had a baseline image and at least
            ' one differing pixel.
            Dim diffCount = _tasks.AsEnumerable().Count(Function(item) item.HasBaseline AndAlso item.DiffPixelCount > 0)
            SetStatusText(String.Format("差分チェック完了（比較: {0}件 / 差分あり: {1}件）", successCount, diffCount))
        Catch ex As OperationCanceledException
            SetStatusText("差分チェックをキャンセルしました。")
        Catch ex As Exception
            SetStatusText("差分チェック中にエラーが発生しました。")
            XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "差分比較処理", actualSaveFolder), "差分比較エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Passing the current caption keeps the completion, cancel or error message set above.
            SetBusyState(False, bsiStatus.Caption)
            ' The source is released only after the awaited comparison has finished or failed.
            DisposeCancellationSource()
            UpdateActionButtonsAvailability()
        End Try
    End Function

End Class
