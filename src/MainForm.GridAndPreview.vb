' Handles the result grid, its filter tabs and context menus, and the before/after/diff preview
' panes of the main form. Grid focus changes feed LoadPreviewForTask, which stores the row in
' _selectedTask and fills the small and large picture editors. The preview context menu uses that
' stored task, while most grid menu commands read the grid's focused row. _activePreviewEditor and
' _activePreviewKind are set on each right-click over a preview image and are then read by the
' preview menu handlers. Before each popup opens, the menu item states are recomputed from which
' files exist and from _isBusy.
Imports System.IO
Imports PageCaptureDiffChecker.Services
Imports PageCaptureDiffChecker.Models
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTab
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "ポップアップメニュー表示制御"

    ''' <summary>
    ''' 結果一覧のコンテキストメニュー表示直前に、選択行の状態（BeforeがOpenかEnableかなど）を判定して反映します。
    ''' </summary>
    Private Sub popupGridMenu_BeforePopup(sender As Object, e As ComponentModel.CancelEventArgs) Handles popupGridMenu.BeforePopup
        ' The focused row may be Nothing (for example, an empty grid), and SyncGridPopupMenuStates
        ' then disables every item.
        SyncGridPopupMenuStates(TryCast(gvResults.GetFocusedRow(), CaptureTask))
    End Sub

    ''' <summary>
    ''' プレビュー画像のコンテキストメニュー表示直前の処理。対象画像の有無を確認します。
    ''' </summary>
    Private Sub popupPreviewMenu_BeforePopup(sender As Object, e As ComponentModel.CancelEventArgs) Handles popupPreviewMenu.BeforePopup
        ' Uses the editor recorded by the last right-click in PreviewPicture_MouseUp, so the
        ' states match the image the menu was opened for.
        SyncPreviewPopupMenuStates(_activePreviewEditor)
    End Sub

    ''' <summary>
    ''' [編集] -> [切り取り] メニューをクリック。入力ボックスのテキストをカットします（処理中は無効）。
    ''' </summary>
    Private Sub bbiUrlCut_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiUrlCut.ItemClick
        ' Cut changes the URL list, so it is blocked while a run is in progress, just like Paste
        ' below.
        If Not _isBusy Then txtUrls.Cut()
    End Sub

    ''' <summary>
    ''' Copy does not change the text, so it stays allowed while busy.
    ''' </summary>
    Private Sub bbiUrlCopy_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiUrlCopy.ItemClick
        txtUrls.Copy()
    End Sub

    Private Sub bbiUrlPaste_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiUrlPaste.ItemClick
        ' Pasting would change the URL input during a run, so it is ignored while _isBusy is set.
        If Not _isBusy Then txtUrls.Paste()
    End Sub

    Private Sub bbiUrlSelectAll_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiUrlSelectAll.ItemClick
        txtUrls.SelectAll()
    End Sub

    Private Sub OpenOutputFolder()
        ' A null setting is treated as empty, and surrounding spaces are removed before the path
        ' is used.
        Dim folder = If(_outputFolder, String.Empty).Trim()
        If String.IsNullOrWhiteSpace(folder) Then
            XtraMessageBox.Show(Me, "保存先フォルダが指定されていません。リボンの「詳細設定」から保存先を指定してください。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim ensureError = String.Empty
        ' The writable check only runs when the folder does not exist yet, so an existing folder
        ' opens without being probed, and a missing one must first be created or verified by
        ' TryEnsureDirectoryWritable.
        If Not Directory.Exists(folder) AndAlso Not ErrorMessageHelper.TryEnsureDirectoryWritable(folder, ensureError) Then
            XtraMessageBox.Show(Me, ensureError, "フォルダ作成エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        OpenPathWithShell(folder)
    End Sub

    Private Sub txtBaselineFolder_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles txtBaselineFolder.ButtonClick
        ' The Delete button clears the baseline folder and saves it at once; any other editor
        ' button opens the folder browser instead.
        If e.Button.Kind = ButtonPredefines.Delete Then
            txtBaselineFolder.Text = String.Empty
            SaveCurrentUserSettings()
            Return
        End If
        Dim inputPath = BrowseFolder("更新前（基準）スクリーンショットが保存されているフォルダを選択してください", txtBaselineFolder.Text)
        ' Cancelling the dialog returns an empty string, which leaves the current text and the
        ' saved settings unchanged.
        If Not String.IsNullOrEmpty(inputPath) Then
            txtBaselineFolder.Text = inputPath
            SaveCurrentUserSettings()
        End If
    End Sub

    ''' <summary>
    ''' Shows the shared folder dialog and returns the chosen path, or an empty string when the user
    ''' does not confirm with OK.
    ''' </summary>
    Private Function BrowseFolder(description As String, initialPath As String) As String
        folderBrowserDialog.Description = description
        folderBrowserDialog.ShowNewFolderButton = True
        ' The starting folder is only preset when it still exists, so a stale setting does not
        ' become the initial selection.
        If Not String.IsNullOrWhiteSpace(initialPath) AndAlso Directory.Exists(initialPath) Then
            folderBrowserDialog.SelectedPath = initialPath
        End If
        Return If(folderBrowserDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK,
                  folderBrowserDialog.SelectedPath,
                  String.Empty)
    End Function

    Private Sub CancelCurrentOperation()
        ' Cancels only when a run is active, a token source exists and cancel has not been
        ' requested yet, so repeated clicks do not request it twice.
        If _isBusy AndAlso _cts IsNot Nothing AndAlso Not _cts.IsCancellationRequested Then
            SetStatusText("キャンセルしています...")
            _cts.Cancel()
            ' Refreshes the commands right after the request so the UI shows the cancelling state
            ' without waiting for the run to end.
            UpdateCommandStates()
        End If
    End Sub

    ''' <summary>
    ''' Matching ignores case and treats Nothing as empty: "TB" gives the tablet preset, "sp" the
    ''' smartphone preset, and Nothing or any other code such as "pc" or "xx" gives the PC preset.
    ''' </summary>
    Private Shared Function ResolvePresetByCode(deviceCode As String) As DevicePreset
        Select Case (If(deviceCode, String.Empty)).ToLowerInvariant()
            Case "tb" : Return DevicePreset.CreateTabletPreset()
            Case "sp" : Return DevicePreset.CreateSmartphonePreset()
            Case Else : Return DevicePreset.CreatePcPreset()
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the task list from the image files already in a folder and marks every entry as
    ''' completed, without capturing anything.
    ''' </summary>
    Private Sub PopulateTasksFromExistingFolder(outputFolder As String)
        _tasks.Clear()

        ' Only the top level is scanned, and extensions are lowercased before comparison, so
        ' "a.PNG" and "b.Jpeg" are included while "c.gif" is not. Directory.GetFiles throws when
        ' the folder does not exist.
        Dim imageFiles = Directory.GetFiles(outputFolder, "*.*", SearchOption.TopDirectoryOnly) _
            .Where(Function(f) Path.GetExtension(f).ToLowerInvariant() = ".png" OrElse
                               Path.GetExtension(f).ToLowerInvariant() = ".jpg" OrElse
                               Path.GetExtension(f).ToLowerInvariant() = ".jpeg") _
            .OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase) _
            .ToList()

        Dim taskId = 1
        For Each filePath In imageFiles
            Dim fileName = Path.GetFileName(filePath)

            ' A file with no recognised prefix falls back to the PC settings.
            Dim deviceCode = "pc"
            Dim deviceName = "PC (1440px)"
            Dim deviceShortLabel = "PC"
            Dim viewportWidth = 1440

            ' The device is chosen by file-name prefix, ignoring case: "SP_top.png" becomes a
            ' smartphone task with a width of 390, "tb_top.png" a tablet task with 768, and
            ' "top.png" stays PC with 1440.
            If fileName.StartsWith("sp_", StringComparison.OrdinalIgnoreCase) Then
                deviceCode = "sp"
                deviceName = "スマホ (390px)"
                deviceShortLabel = "スマホ"
                viewportWidth = 390
            ElseIf fileName.StartsWith("tb_", StringComparison.OrdinalIgnoreCase) Then
                deviceCode = "tb"
                deviceName = "タブレット (768px)"
                deviceShortLabel = "タブレット"
                viewportWidth = 768
            End If

            ' Reads the stored pixel size of the file, which fills ImageWidth and ImageHeight
            ' below.
            Dim imageSize = ImageDiffService.TryReadImageSize(filePath)

            ' No source URL is known for a file found on disk, so the file name is used as Url.
            ' CapturedAt takes the file's last write time.
            _tasks.Add(New CaptureTask() With {
                .TaskId = taskId,
                .Url = fileName,
                .DeviceCode = deviceCode,
                .DeviceName = deviceName,
                .DeviceShortLabel = deviceShortLabel,
                .ViewportWidth = viewportWidth,
                .FileName = fileName,
                .OutputImagePath = filePath,
                .ImageWidth = imageSize.Width,
                .ImageHeight = imageSize.Height,
                .Status = CaptureTaskStatus.Completed,
                .CapturedAt = File.GetLastWriteTime(filePath)
            })
            taskId += 1
        Next
    End Sub

#End Region

#Region "結果一覧・フィルタ・描画（インライン編集操作なし）"

    ''' <summary>
    ''' Switching tabs replaces the grid filter so that only the matching rows are shown.
    ''' </summary>
    Private Sub tabFilter_SelectedPageChanged(sender As Object, e As TabPageChangedEventArgs) Handles tabFilter.SelectedPageChanged
        ApplyActiveFilter()
    End Sub

    ''' <summary>
    ''' The filter strings refer to CaptureTask properties by name and compare against literal
    ''' values, so renaming a property or changing the error status text stops the filter from
    ''' matching. Any tab not listed here clears the filter and shows all rows.
    ''' </summary>
    Private Sub ApplyActiveFilter()
        If tabFilter.SelectedTabPage Is tpFilterDiff Then
            ' The diff tab only lists rows that had a baseline to compare with and at least one
            ' differing pixel.
            gvResults.ActiveFilterString = "[HasBaseline] = True And [DiffPixelCount] > 0"
        ElseIf tabFilter.SelectedTabPage Is tpFilterPc Then
            gvResults.ActiveFilterString = "[DeviceCode] = 'pc'"
        ElseIf tabFilter.SelectedTabPage Is tpFilterTablet Then
            gvResults.ActiveFilterString = "[DeviceCode] = 'tb'"
        ElseIf tabFilter.SelectedTabPage Is tpFilterSmartphone Then
            gvResults.ActiveFilterString = "[DeviceCode] = 'sp'"
        ElseIf tabFilter.SelectedTabPage Is tpFilterError Then
            gvResults.ActiveFilterString = "[StatusText] = 'エラー'"
        Else
            gvResults.ActiveFilterString = String.Empty
        End If
    End Sub

    Private Sub gvResults_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles gvResults.CustomColumnDisplayText
        ' Only the diff-rate column is reformatted; every other column keeps its default text.
        If e.Column Is colDiffRatePercent Then
            ' A missing value, such as a row that has no comparison yet, is shown as "-".
            If e.Value Is Nothing OrElse e.Value Is DBNull.Value Then
                e.DisplayText = "-"
            Else
                ' The value is shown as it is, with no multiplication by 100: 0.5 becomes "0.50%"
                ' and 3.14159 becomes "3.14%".
                Dim rate As Double = Convert.ToDouble(e.Value)
                e.DisplayText = rate.ToString("0.00") & "%"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Colours each cell by the row's severity: the whole row gets the background colour, and only
    ''' the diff-rate, judgment and (for errors) status columns also get the text colour. Severities
    ''' not listed keep the default look.
    ''' </summary>
    Private Sub gvResults_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles gvResults.RowCellStyle
        Dim item = TryCast(gvResults.GetRow(e.RowHandle), CaptureTask)
        If item Is Nothing Then Return

        Select Case item.Severity
            Case DiffSeverity.Major, DiffSeverity.Failed
                e.Appearance.BackColor = ColorErrorBg
                If e.Column Is colDiffRatePercent OrElse e.Column Is colDiffJudgment OrElse e.Column Is colStatusText Then
                    e.Appearance.ForeColor = ColorErrorFg
                End If
            Case DiffSeverity.Minor
                e.Appearance.BackColor = ColorWarnBg
                If e.Column Is colDiffRatePercent OrElse e.Column Is colDiffJudgment Then
                    e.Appearance.ForeColor = ColorWarnFg
                End If
            Case DiffSeverity.NoChange
                e.Appearance.BackColor = ColorOkBg
                If e.Column Is colDiffRatePercent OrElse e.Column Is colDiffJudgment Then
                    e.Appearance.ForeColor = ColorOkFg
                End If
        End Select
    End Sub

    Private Sub gvResults_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles gvResults.FocusedRowChanged
        Dim item = TryCast(gvResults.GetRow(e.FocusedRowHandle), CaptureTask)
        LoadPreviewForTask(item)
    End Sub

    Private Sub gvResults_DoubleClick(sender As Object, e As EventArgs) Handles gvResults.DoubleClick
        ' MousePosition is in screen coordinates, so it is converted to grid client coordinates
        ' before hit testing.
        Dim pt = gridResults.PointToClient(Control.MousePosition)
        Dim hitInfo As GridHitInfo = gvResults.CalcHitInfo(pt)
        ' Only double-clicks on a row open the detail dialog; clicks on headers or on empty grid
        ' space are ignored.
        If hitInfo.InRow OrElse hitInfo.InRowCell Then
            ShowSelectedDiffDetailDialog()
        End If
    End Sub

    Private Sub bbiShowDiffDetail_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiShowDiffDetail.ItemClick
        ShowSelectedDiffDetailDialog()
    End Sub

    Private Sub ShowSelectedDiffDetailDialog()
        Dim item = TryCast(gvResults.GetFocusedRow(), CaptureTask)
        If item Is Nothing Then Return
        ' The dialog receives the task and the current fit-mode flag, and it is disposed when it
        ' closes.
        Using dlg As New DiffDetailDialog(item, _isFitMode)
            dlg.ShowDialog(Me)
        End Using
    End Sub

#End Region

#Region "グリッドの右クリックメニュー制御（画像/データ操作）"

    ''' <summary>
    ''' Shows the grid menu manually, and only over a row, so right-clicking headers or blank space
    ''' opens nothing.
    ''' </summary>
    Private Sub gvResults_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles gvResults.PopupMenuShowing
        Dim hitInfo = gvResults.CalcHitInfo(e.Point)
        If hitInfo.InRow OrElse hitInfo.InRowCell Then
            ' The clicked row is focused first because the menu handlers read GetFocusedRow, so
            ' they act on the row under the cursor.
            gvResults.FocusedRowHandle = hitInfo.RowHandle
            Dim item = TryCast(gvResults.GetRow(hitInfo.RowHandle), CaptureTask)
            If item IsNot Nothing Then
                SyncGridPopupMenuStates(item)
                popupGridMenu.ShowPopup(gridResults.PointToScreen(e.Point))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets each grid menu item from the given row, based on which of its files exist on disk and
    ''' whether a run is in progress.
    ''' </summary>
    Private Sub SyncGridPopupMenuStates(item As CaptureTask)
        ' 比較エラー（タイムアウト、キャプチャー失敗など）でも、Before、After、URLを開く、フォルダを開く、
        ' 外部アプリで開く、保存する、コピーは可能にしておく
        If item Is Nothing Then
            bbiShowDiffDetail.Enabled = False
            bbiOpenAfter.Enabled = False
            bbiOpenDiffMenu.Enabled = False
            bbiOpenBefore.Enabled = False
            bbiOpenUrlInBrowser.Enabled = False
            bbiOpenFolder.Enabled = False
            bbiSaveImageAs.Enabled = False
            bbiCopyUrl.Enabled = False
            bbiCopyFilePath.Enabled = False
            bbiRecaptureSelected.Enabled = False
            bbiRemoveSelectedRow.Enabled = False
            Return
        End If

        ' Each image check needs both a non-blank path and an existing file, so a task whose file
        ' was deleted after capture disables the matching command.
        Dim afterExists = Not String.IsNullOrWhiteSpace(item.OutputImagePath) AndAlso File.Exists(item.OutputImagePath)
        Dim diffExists = Not String.IsNullOrWhiteSpace(item.DiffImagePath) AndAlso File.Exists(item.DiffImagePath)
        Dim beforeExists = Not String.IsNullOrWhiteSpace(item.BaselineImagePath) AndAlso File.Exists(item.BaselineImagePath)
        Dim capturableUrl = String.Empty
        Dim hasCapturableUrl = TryGetCapturableUrl(item, capturableUrl)

        bbiShowDiffDetail.Enabled = True
        bbiOpenAfter.Enabled = afterExists
        bbiOpenDiffMenu.Enabled = diffExists
        bbiOpenBefore.Enabled = beforeExists
        bbiOpenUrlInBrowser.Enabled = hasCapturableUrl
        ' Open Folder depends on the folder that contains the after image, not on the image
        ' itself.
        bbiOpenFolder.Enabled = Not String.IsNullOrWhiteSpace(item.OutputImagePath) AndAlso Directory.Exists(Path.GetDirectoryName(item.OutputImagePath))
        ' Save is enabled when either the diff or the after image exists; this matches
        ' bbiSaveImageAs_ItemClick, which prefers the diff image.
        bbiSaveImageAs.Enabled = If(diffExists, True, afterExists)
        bbiCopyUrl.Enabled = hasCapturableUrl
        bbiCopyFilePath.Enabled = Not String.IsNullOrWhiteSpace(item.OutputImagePath)
        ' Recapture and row removal change the task list, so both are disabled while _isBusy is
        ' set.
        bbiRecaptureSelected.Enabled = If(_isBusy, False, hasCapturableUrl)
        bbiRemoveSelectedRow.Enabled = Not _isBusy
    End Sub

    Private Sub bbiOpenAfter_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenAfter.ItemClick
        OpenSelectedAfterImage()
    End Sub

    Private Sub bbiOpenDiffMenu_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenDiffMenu.ItemClick
        OpenSelectedDiffImage()
    End Sub

    Private Sub bbiOpenBefore_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenBefore.ItemClick
        Dim item = TryCast(gvResults.GetFocusedRow(), CaptureTask)
        ' The file is checked again at click time, because it may have been removed after the menu
        ' was opened.
        If item IsNot Nothing AndAlso File.Exists(item.BaselineImagePath) Then
            OpenPathWithShell(item.BaselineImagePath)
        End If
    End Sub

    ''' <summary>
    ''' Shared with the preview menu's open-URL item, so it first uses the task shown in the preview
    ''' and only falls back to the focused grid row when no task is selected.
    ''' </summary>
    Private Sub bbiOpenUrlInBrowser_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenUrlInBrowser.ItemClick, bbiPrevOpenUrl.ItemClick
        Dim item = If(_selectedTask, TryCast(gvResults.GetFocusedRow(), CaptureTask))
        If item Is Nothing Then Return

        Dim capturableUrl = String.Empty
        ' Nothing opens unless TryGetCapturableUrl yields a URL; the URL it returns is what gets
        ' opened.
        If Not TryGetCapturableUrl(item, capturableUrl) Then
            Return
        End If

        OpenPathWithShell(capturableUrl)
    End Sub

    Private Sub bbiOpenFolder_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenFolder.ItemClick
        Dim item = TryCast(gvResults.GetFocusedRow(), CaptureTask)
        If item IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(item.OutputImagePath) Then
            OpenFolderOrSelectFile(item.OutputImagePath)
        End If
    End Sub

    Private Sub bbiSaveImageAs_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSaveImageAs.ItemClick
        Dim item = TryCast(gvResults.GetFocusedRow(), CaptureTask)
        If item IsNot Nothing Then
            ' Saves the diff image when that file exists; otherwise it saves the after image path,
            ' which may be blank or missing.
            Dim targetImagePath = If(Not String.IsNullOrWhiteSpace(item.DiffImagePath) AndAlso File.Exists(item.DiffImagePath), item.DiffImagePath, item.OutputImagePath)
            SaveImageFileAs(targetImagePath)
        End If
    End Sub

    Private Sub bbiCopyUrl_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyUrl.ItemClick
        CopyFocusedTaskUrl()
    End Sub

    Private Sub bbiCopyFilePath_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCopyFilePath.ItemClick
        Dim item = TryCast(gvResults.GetFocusedRow(), CaptureTask)
        If item IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(item.OutputImagePath) Then
            ' Clipboard access can fail (for example, when another process holds it), so any error
            ' is shown as a warning instead of being thrown.
            Try
                Clipboard.SetText(item.OutputImagePath)
                SetStatusText("保存ファイルパスをコピーしました。")
            Catch ex As Exception
                XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "クリップボードへのコピー", Nothing), "コピーエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End If
    End Sub

    Private Sub bbiRemoveSelectedRow_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiRemoveSelectedRow.ItemClick
        RemoveFocusedTaskRow()
    End Sub

    Private Sub CopyFocusedTaskUrl()
        Dim item = TryCast(gvResults.GetFocusedRow(), CaptureTask)
        If item Is Nothing Then Return

        Dim capturableUrl = String.Empty
        ' The URL is copied only when TryGetCapturableUrl succeeds for this row, which matches the
        ' enabled state of bbiCopyUrl.
        If Not TryGetCapturableUrl(item, capturableUrl) Then
            Return
        End If

        Try
            Clipboard.SetText(item.Url)
            SetStatusText("URLをコピーしました。")
        Catch ex As Exception
            XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "クリップボードへのコピー", Nothing), "コピーエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub RemoveFocusedTaskRow()
        ' The task list is not changed during a run, even if this is reached another way than
        ' through the disabled menu item.
        If _isBusy Then Return

        Dim item = TryCast(gvResults.GetFocusedRow(), CaptureTask)
        If item Is Nothing Then Return

        ' After removal the counters, tabs and buttons are refreshed, then the preview is reloaded
        ' for whichever row the grid now focuses, which may be Nothing when the list becomes
        ' empty.
        _tasks.Remove(item)
        UpdateKpiAndTabs()
        UpdateActionButtonsAvailability()
        Dim nextFocusedItem = TryCast(gvResults.GetFocusedRow(), CaptureTask)
        LoadPreviewForTask(nextFocusedItem)
        SetStatusText("選択行を結果一覧から削除しました。")
    End Sub
#End Region

#Region "プレビュー画像のコンテキストメニュー"

    ''' <summary>
    ''' One handler serves all six preview editors, and it only reacts to the right mouse button.
    ''' </summary>
    Private Sub PreviewPicture_MouseUp(sender As Object, e As MouseEventArgs) Handles picBefore.MouseUp, picAfter.MouseUp, picDiff.MouseUp, picLargeDiff.MouseUp, picLargeAfter.MouseUp, picLargeBefore.MouseUp
        If e.Button <> MouseButtons.Right Then Return
        Dim editor = TryCast(sender, PictureEdit)
        If editor Is Nothing Then Return
        ' Stores the clicked editor and its image kind; the preview menu handlers later read both
        ' to decide which file or bitmap to use.
        _activePreviewEditor = editor

        ' Both before editors map to the before kind and both diff editors to the diff kind; every
        ' other editor, which here means the after ones, falls to the after kind. The
        ' external-open icon is changed to match.
        If editor Is picBefore OrElse editor Is picLargeBefore Then
            _activePreviewKind = PreviewImageKind.BeforeImage
            SvgIconProvider.ApplyToBarItem(bbiPrevOpenExternal, AppIconKey.ImageBefore, 16)
        ElseIf editor Is picDiff OrElse editor Is picLargeDiff Then
            _activePreviewKind = PreviewImageKind.DiffImage
            SvgIconProvider.ApplyToBarItem(bbiPrevOpenExternal, AppIconKey.ImageDiff, 16)
        Else
            _activePreviewKind = PreviewImageKind.AfterImage
            SvgIconProvider.ApplyToBarItem(bbiPrevOpenExternal, AppIconKey.ImageAfter, 16)
        End If

        SyncPreviewPopupMenuStates(editor)
        ' Cursor.Position is already in screen coordinates, so it is passed to ShowPopup as it is.
        popupPreviewMenu.ShowPopup(Cursor.Position)
    End Sub

    ''' <summary>
    ''' Separates two conditions: whether the file behind the active image exists on disk (for open
    ''' and folder) and whether the editor holds a bitmap (for copy and zoom). Save is enabled if
    ''' either holds.
    ''' </summary>
    Private Sub SyncPreviewPopupMenuStates(editor As PictureEdit)
        Dim activeImagePath = GetActivePreviewImagePath()
        Dim activeImageExists = Not String.IsNullOrWhiteSpace(activeImagePath) AndAlso File.Exists(activeImagePath)
        Dim hasImage = editor IsNot Nothing AndAlso editor.Image IsNot Nothing
        Dim capturableUrl = String.Empty
        ' Uses the task shown in the preview rather than the focused grid row.
        Dim hasCapturableUrl = TryGetCapturableUrl(_selectedTask, capturableUrl)

        bbiPrevOpenExternal.Enabled = activeImageExists
        bbiPrevSaveAs.Enabled = If(activeImageExists, True, hasImage)
        bbiPrevCopyImage.Enabled = hasImage
        bbiPrevOpenFolder.Enabled = activeImageExists
        ' Zoom toggle depends on any preview editor having an image, while zoom reset only depends
        ' on the editor that was clicked.
        bbiPrevToggleZoom.Enabled = HasAnyPreviewImage()
        bbiPrevResetZoom.Enabled = hasImage
        bbiPrevOpenUrl.Enabled = hasCapturableUrl
    End Sub

    ''' <summary>
    ''' Maps the last right-clicked image kind to the matching path of the previewed task, and
    ''' returns an empty string when no task is selected or the kind is not recognised.
    ''' </summary>
    Private Function GetActivePreviewImagePath() As String
        If _selectedTask Is Nothing Then Return String.Empty

        Select Case _activePreviewKind
            Case PreviewImageKind.BeforeImage
                Return _selectedTask.BaselineImagePath
            Case PreviewImageKind.AfterImage
                Return _selectedTask.OutputImagePath
            Case PreviewImageKind.DiffImage
                Return _selectedTask.DiffImagePath
            Case Else
                Return String.Empty
        End Select
    End Function

    Private Sub bbiPrevOpenExternal_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPrevOpenExternal.ItemClick
        Dim activeImagePath = GetActivePreviewImagePath()
        If Not String.IsNullOrWhiteSpace(activeImagePath) AndAlso File.Exists(activeImagePath) Then
            OpenPathWithShell(activeImagePath)
        End If
    End Sub

    Private Sub bbiPrevSaveAs_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPrevSaveAs.ItemClick
        Dim activeImagePath = GetActivePreviewImagePath()
        ' A file on disk is preferred; if it is missing but the editor still shows a bitmap, the
        ' bitmap is saved with "preview.png" as the suggested name.
        If Not String.IsNullOrWhiteSpace(activeImagePath) AndAlso File.Exists(activeImagePath) Then
            SaveImageFileAs(activeImagePath)
        ElseIf _activePreviewEditor IsNot Nothing AndAlso _activePreviewEditor.Image IsNot Nothing Then
            SaveBitmapAs(_activePreviewEditor.Image, "preview.png")
        End If
    End Sub

    Private Sub bbiPrevCopyImage_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPrevCopyImage.ItemClick
        If _activePreviewEditor IsNot Nothing AndAlso _activePreviewEditor.Image IsNot Nothing Then
            Try
                Clipboard.SetImage(_activePreviewEditor.Image)
                SetStatusText("プレビュー画像をコピーしました。")
            Catch ex As Exception
                XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "画像のクリップボードコピー", Nothing), "コピーエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End If
    End Sub

    Private Sub bbiPrevOpenFolder_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPrevOpenFolder.ItemClick
        Dim activeImagePath = GetActivePreviewImagePath()
        ' Only blankness is checked here, and the path is passed to OpenFolderOrSelectFile even if
        ' the file no longer exists.
        If Not String.IsNullOrWhiteSpace(activeImagePath) Then
            OpenFolderOrSelectFile(activeImagePath)
        End If
    End Sub

    Private Sub bbiPrevResetZoom_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPrevResetZoom.ItemClick
        If _activePreviewEditor IsNot Nothing Then
            ' Changes only the editor that was right-clicked, setting it to 100%; the other
            ' preview editors keep their zoom.
            _activePreviewEditor.Properties.ZoomPercent = 100
            SetStatusText("プレビューのズーム倍率を 100% に戻しました。")
        End If
    End Sub

#End Region

#Region "プレビューアイテムの切り替えと動的読み込み"

    ''' <summary>
    ''' The selected task is stored first, so the preview menu and the open-URL command refer to
    ''' this row even when it is Nothing. The previous images are released before new ones are
    ''' loaded.
    ''' </summary>
    Private Sub LoadPreviewForTask(item As CaptureTask)
        _selectedTask = item
        DisposePreviewImages()

        If item Is Nothing Then
            ClearPreviewPanels()
            Return
        End If

        Dim sizeBadge = If(item.HasSizeChange, "【ページサイズ変化あり】", String.Empty)
        ' The summary line combines device, URL, diff rate and judgment, and page size, and adds a
        ' badge when the page size has changed.
        lblPreviewSummary.Text = $"[{item.DeviceName}] {item.Url}  |  差分率: {item.DiffRateDisplay} ({item.DiffJudgment})  |  サイズ: {item.DimensionsText} {sizeBadge}"

        Dim afterExists = Not String.IsNullOrWhiteSpace(item.OutputImagePath) AndAlso File.Exists(item.OutputImagePath)
        Dim beforeExists = Not String.IsNullOrWhiteSpace(item.BaselineImagePath) AndAlso File.Exists(item.BaselineImagePath)
        Dim diffExists = Not String.IsNullOrWhiteSpace(item.DiffImagePath) AndAlso File.Exists(item.DiffImagePath)
        Dim loadErrMsg = String.Empty

        ' Each image is loaded only when its file exists, and the same loaded image is shared by
        ' the small and the large editor. Missing files leave both editors without an image.
        If beforeExists Then
            ' All three loads write to the same error variable, so the status message reflects
            ' whatever text is left after the three calls.
            Dim beforeImg = LoadImageWithoutLock(item.BaselineImagePath, loadErrMsg)
            picBefore.Image = beforeImg
            picLargeBefore.Image = beforeImg
        End If
        If afterExists Then
            Dim afterImg = LoadImageWithoutLock(item.OutputImagePath, loadErrMsg)
            picAfter.Image = afterImg
            picLargeAfter.Image = afterImg
        End If
        If diffExists Then
            Dim diffImg = LoadImageWithoutLock(item.DiffImagePath, loadErrMsg)
            picDiff.Image = diffImg
            picLargeDiff.Image = diffImg
        End If

        If Not String.IsNullOrEmpty(loadErrMsg) Then
            SetStatusText("一部プレビュー画像の読み込みに失敗しました：" & loadErrMsg)
        End If

        ' Menu states and the zoom mode are applied after the images are set, because both depend
        ' on which images are present.
        UpdateSelectionBoundMenuStates(afterExists, diffExists)
        ApplyPreviewZoomMode()
    End Sub

    ''' <summary>
    ''' Resets the preview to its empty state: it releases the images, shows the usage hint, and
    ''' disables the commands that need a selected row.
    ''' </summary>
    Private Sub ClearPreviewPanels()
        DisposePreviewImages()
        lblPreviewSummary.Text = "プレビュー：一覧から行を選択すると、更新前 / 更新後 / 差分を表示します（ダブルクリックで詳細表示）。"
        UpdateSelectionBoundMenuStates(False, False)
    End Sub

#End Region

End Class
