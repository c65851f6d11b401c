' Helpers for the main form: they enable or disable ribbon, header and context-menu commands, load
' and switch the preview images, save or open capture files through the shell, and build capture
' options from the UI. Most of them share the form's state: `_tasks`, `_selectedTask`, `_isBusy`,
' `_cts`, `_isFitMode` and `_outputFolder`. `SetBusyState` must set `_isBusy` before it calls
' `UpdateCommandStates`. `UpdateCommandStates` reads that flag and then finishes with
' `UpdateSelectionBoundMenuStates` and `SyncGridPopupMenuStates`. The path utilities at the end
' compare folders after normalizing them, and they name a new timestamped capture folder next to
' the current output folder.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Threading
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports PageCaptureDiffChecker.Models
Imports PageCaptureDiffChecker.Services

Partial Public Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ' =========================================================================
    ' UI状態の一括更新
    ' =========================================================================

    Private Sub UpdateSelectionBoundMenuStates(hasAfter As Boolean, hasDiff As Boolean)
        ' hasAfter and hasDiff come from UpdateCommandStates, which has already checked that the
        ' files exist on disk; the zoom button depends only on what the preview boxes currently
        ' show.
        bbiOpenCurrent.Enabled = hasAfter
        bbiOpenDiff.Enabled = hasDiff
        bbiToggleZoom.Enabled = HasAnyPreviewImage()
    End Sub

    Private Function HasAnyPreviewImage() As Boolean
        ' Only the three small preview boxes are checked; an image shown only in a large box does
        ' not enable the zoom toggle.
        Return picBefore.Image IsNot Nothing OrElse picAfter.Image IsNot Nothing OrElse picDiff.Image IsNot Nothing
    End Function

    Private Shared Function TryGetCapturableUrl(item As CaptureTask, ByRef normalizedUrl As String) As Boolean
        ' The out value is cleared first so callers get an empty string on every False path. A
        ' null task, a blank URL, or a Url equal to FileName ignoring case (for example both
        ' "top.png") returns False without attempting normalization.
        normalizedUrl = String.Empty
        If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Url) Then Return False
        If String.Equals(item.Url, item.FileName, StringComparison.OrdinalIgnoreCase) Then Return False
        Return SitemapService.TryNormalizeUrl(item.Url, normalizedUrl)
    End Function

    Private Sub DisposePreviewImages()
        ' The same Image instance can sit in more than one box, so distinct references are
        ' collected first and each box is detached before anything is disposed; this way no image
        ' is disposed twice and no box keeps a disposed image. Null boxes are skipped.
        Dim pictureEdits = New PictureEdit() {picBefore, picAfter, picDiff, picLargeDiff, picLargeAfter, picLargeBefore}
        Dim disposedImages As New List(Of Image)()
        For Each pictureEdit In pictureEdits
            If pictureEdit Is Nothing Then Continue For
            Dim currentImage = pictureEdit.Image
            pictureEdit.Image = Nothing
            If currentImage IsNot Nothing AndAlso Not disposedImages.Contains(currentImage) Then
                disposedImages.Add(currentImage)
            End If
        Next
        For Each img In disposedImages
            img.Dispose()
        Next
    End Sub

    ' =========================================================================
    ' プレビュー画像ロード（ファイルロックなし）
    ' =========================================================================

    Private Shared Function LoadImageWithoutLock(filePath As String, ByRef errorNote As String) As Image
        ' The whole file is read into memory, decoded from a MemoryStream and copied into a new
        ' Bitmap, so the returned image depends on neither the stream nor the file and the file is
        ' not held open afterwards.
        Try
            Dim bytes As Byte() = ErrorMessageHelper.ExecuteWithFileLockRetry(Function() File.ReadAllBytes(filePath), 2, 250)
            Using ms As New MemoryStream(bytes)
                Using tempImage = Image.FromStream(ms, False, False)
                    Return New Bitmap(tempImage)
                End Using
            End Using
        Catch ex As Exception
            ' An existing errorNote is kept, so when a caller reuses one variable across several
            ' loads the first failure's text wins; every failure returns Nothing.
            If String.IsNullOrEmpty(errorNote) Then
                errorNote = If(ErrorMessageHelper.IsFileInUseException(ex), "ファイルが別アプリで使用中です", ex.Message)
            End If
            Return Nothing
        End Try
    End Function

    ' =========================================================================
    ' ズームモード切り替え（リボンボタンでフィット / 等倍を切り替える）
    ' =========================================================================

    Private Sub TogglePreviewZoomMode()
        ' The flipped mode is applied to all preview boxes and then persisted through the user
        ' settings.
        _isFitMode = Not _isFitMode
        ApplyPreviewZoomMode()
        SaveCurrentUserSettings()
    End Sub

    Private Sub ApplyPreviewZoomMode()
        ' Zoom scales the image to fit and Clip shows it at actual size. The caption names the
        ' current mode, but both toolbar buttons get the icon of the mode a click would switch to:
        ' ZoomActual while fitting.
        Dim mode = If(_isFitMode, PictureSizeMode.Zoom, PictureSizeMode.Clip)
        ' ツールバーボタンのキャプション・アイコンを現在モードに応じて更新する
        bbiToggleZoom.Caption = If(_isFitMode, "全体フィット", "等倍スクロール")
        SvgIconProvider.ApplyToBarItem(bbiToggleZoom, If(_isFitMode, AppIconKey.ZoomActual, AppIconKey.ZoomFit), 16)
        SvgIconProvider.ApplyToBarItem(bbiPrevToggleZoom, If(_isFitMode, AppIconKey.ZoomActual, AppIconKey.ZoomFit), 16)
        ' The large boxes get the same size mode as the small ones, so both preview layouts always
        ' agree.
        picBefore.Properties.SizeMode = mode
        picAfter.Properties.SizeMode = mode
        picDiff.Properties.SizeMode = mode
        picLargeDiff.Properties.SizeMode = mode
        picLargeAfter.Properties.SizeMode = mode
        picLargeBefore.Properties.SizeMode = mode
    End Sub

    ' =========================================================================
    ' 選択行ベースのシェル操作（グリッドメニュー / キーボードからも利用）
    ' =========================================================================

    Private Sub OpenSelectedAfterImage()
        ' The explicitly selected task takes precedence over the focused grid row; if there is no
        ' task or the After file is missing, nothing happens.
        Dim task = If(_selectedTask, TryCast(gvResults.GetFocusedRow(), CaptureTask))
        If task IsNot Nothing AndAlso File.Exists(task.OutputImagePath) Then OpenPathWithShell(task.OutputImagePath)
    End Sub

    Private Sub OpenSelectedDiffImage()
        ' Same lookup as OpenSelectedAfterImage, but for the diff image path.
        Dim task = If(_selectedTask, TryCast(gvResults.GetFocusedRow(), CaptureTask))
        If task IsNot Nothing AndAlso File.Exists(task.DiffImagePath) Then OpenPathWithShell(task.DiffImagePath)
    End Sub

    ' =========================================================================
    ' プレビュー画像を別名で保存
    ' =========================================================================

    ''' <summary>アクティブキャプチャの画像ファイル（After 等）を別名で保存する。</summary>
    Private Sub SaveImageFileAs(sourcePath As String)
        ' A blank or missing source returns before the dialog is shown.
        If String.IsNullOrWhiteSpace(sourcePath) OrElse Not File.Exists(sourcePath) Then Return

        Dim ext = Path.GetExtension(sourcePath).ToLowerInvariant()
        saveImageDialog.FileName = Path.GetFileName(sourcePath)
        ' The source file name is proposed, and filter index 2 is preselected for .jpg/.jpeg
        ' sources, 1 for all others.
        saveImageDialog.FilterIndex = If(ext = ".jpg" OrElse ext = ".jpeg", 2, 1)

        If saveImageDialog.ShowDialog(Me) <> DialogResult.OK Then Return

        Try
            Dim destPath = saveImageDialog.FileName
            Dim destExt = Path.GetExtension(destPath).ToLowerInvariant()

            ' Matching extensions mean a byte copy that overwrites the destination. Otherwise the
            ' image is decoded to 32bpp ARGB and re-encoded as JPEG for a .jpg/.jpeg destination
            ' and as PNG for any other extension; for example a.png saved as b.jpg is re-encoded
            ' as JPEG.
            If String.Equals(ext, destExt, StringComparison.OrdinalIgnoreCase) Then
                ' 同形式なら File.Copy でメタデータ保持
                ErrorMessageHelper.ExecuteWithFileLockRetry(Sub() File.Copy(sourcePath, destPath, True), 2, 250)
            Else
                ' 異種別は 32bpp ARGB 経由で保存
                Using bmp = ImageDiffService.LoadAs32bppArgbBitmap(sourcePath)
                    Dim fmt = If(destExt = ".jpg" OrElse destExt = ".jpeg", ImageFormat.Jpeg, ImageFormat.Png)
                    ErrorMessageHelper.ExecuteWithFileLockRetry(Sub() bmp.Save(destPath, fmt), 2, 250)
                End Using
            End If
            SetStatusText("画像を保存しました。")
        Catch ex As Exception
            ' Copy or encode failures show a dialog naming the chosen destination, and the status
            ' text is left unchanged.
            XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "画像ファイルの保存", saveImageDialog.FileName),
                                "保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>合成済み Bitmap（差分画像など）を別名で保存する。</summary>
    Private Sub SaveBitmapAs(img As Image, defaultFileName As String)
        ' The caller keeps ownership of img; it is only saved, never disposed here. The filter
        ' always resets to index 1, and the destination extension alone decides between JPEG and
        ' PNG.
        If img Is Nothing Then Return

        saveImageDialog.FileName = defaultFileName
        ' Index 1 is forced on every call, so a filter chosen in an earlier save does not carry
        ' over.
        saveImageDialog.FilterIndex = 1

        If saveImageDialog.ShowDialog(Me) <> DialogResult.OK Then Return

        Try
            Dim destPath = saveImageDialog.FileName
            Dim destExt = Path.GetExtension(destPath).ToLowerInvariant()
            Dim format = If(destExt = ".jpg" OrElse destExt = ".jpeg", ImageFormat.Jpeg, ImageFormat.Png)
            ErrorMessageHelper.ExecuteWithFileLockRetry(Sub() img.Save(destPath, format), 2, 250)
            SetStatusText("画像を保存しました。")
        Catch ex As Exception
            XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "画像ファイルの保存", saveImageDialog.FileName),
                                "保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' =========================================================================
    ' フォルダを開く / ファイルを選択して開く
    ' =========================================================================

    ''' <summary>
    ''' ファイルが存在すれば Explorer で選択状態にし、存在しなければ親フォルダを開く。
    ''' </summary>
    Private Sub OpenFolderOrSelectFile(filePath As String)
        ' An existing file is shown selected in Explorer, with the path quoted so spaces survive.
        ' Otherwise the parent folder is opened if it exists; if neither exists, the call does
        ' nothing.
        If String.IsNullOrWhiteSpace(filePath) Then Return
        Try
            If File.Exists(filePath) Then
                ' The returned Process is disposed at once; this releases only the handle, not the
                ' Explorer window.
                ReleaseStartedProcess(Process.Start(New ProcessStartInfo("explorer.exe", $"/select,""{filePath}""") With {.UseShellExecute = True}))
                Return
            End If
            Dim dir = Path.GetDirectoryName(filePath)
            If Not String.IsNullOrEmpty(dir) AndAlso Directory.Exists(dir) Then
                OpenPathWithShell(dir)
            End If
        Catch ex As Exception
            XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "フォルダを開く操作", filePath),
                                "開けません", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ' =========================================================================
    ' オプション構築の一元化・ステータス関連
    ' =========================================================================

    ''' <summary>現在の UI 状態から CaptureOptions を構築する。</summary>
    Private Function BuildOptionsFromUi() As CaptureOptions
        ' Presets are added in a fixed order (PC, tablet, smartphone). With none checked the list
        ' is empty, which UpdateCommandStates already prevents from reaching Start.
        Dim devices As New List(Of DevicePreset)()
        If chkPc.Checked Then devices.Add(DevicePreset.CreatePcPreset())
        If chkTablet.Checked Then devices.Add(DevicePreset.CreateTabletPreset())
        If chkSmartphone.Checked Then devices.Add(DevicePreset.CreateSmartphonePreset())

        ' Index 1 selects JPG; every other value, including unset ones, falls back to PNG.
        Dim format As ImageOutputFormat = If(_outputFormatIndex = 1, ImageOutputFormat.Jpg, ImageOutputFormat.Png)
        ' Null folders become empty and both folders are trimmed. JPEG quality, page timeout and
        ' SaveDiffImageWhenZero are fixed here rather than read from the UI.
        Return New CaptureOptions() With {
            .Urls = SitemapService.ParseUrlLines(txtUrls.Text),
            .Devices = devices,
            .OutputFolder = If(_outputFolder, String.Empty).Trim(),
            .BaselineFolder = If(txtBaselineFolder.Text, String.Empty).Trim(),
            .OutputFormat = format,
            .JpegQuality = 90,
            .WaitAfterLoadMs = _waitAfterLoadMs,
            .EnableLazyLoadScroll = _enableLazyLoadScroll,
            .ColorTolerance = _colorTolerance,
            .PageTimeoutSeconds = 30,
            .SaveDiffImageWhenZero = False
        }
    End Function

    Private Sub SetStatusText(statusText As String)
        ' A null caption is turned into an empty string.
        bsiStatus.Caption = If(statusText, String.Empty)
    End Sub

    Private Sub SetProgressValue(currentValue As Integer, maxValue As Integer, showTitle As Boolean)
        ' The maximum is raised to at least 1 and the value clamped into 0..max. For example (5,
        ' 0) shows 1 of 1, and (-3, 10) shows 0 of 10.
        Dim safeMax = Math.Max(1, maxValue)
        repoProgressBar.Maximum = safeMax
        repoProgressBar.ShowTitle = showTitle
        beiProgress.EditValue = Math.Min(safeMax, Math.Max(0, currentValue))
    End Sub

    Private Sub SetBusyState(busy As Boolean, statusText As String)
        ' The flag must be set before UpdateCommandStates runs, because every busy-dependent
        ' command reads it.
        _isBusy = busy
        SetStatusText(statusText)
        txtUrls.Enabled = Not busy
        grpDevices.Enabled = Not busy
        txtBaselineFolder.Enabled = Not busy
        UpdateCommandStates()
    End Sub

    Private Sub UpdateActionButtonsAvailability()
        ' Kept as a separate entry point that simply recomputes every command state.
        UpdateCommandStates()
    End Sub

    Private Sub UpdateCommandStates()
        Dim input = If(txtUrls.Text, String.Empty)
        ' hasInput is true for any non-empty text, even whitespace, and drives the first header
        ' button. Start instead needs at least one parsed URL.
        Dim hasInput = Not String.IsNullOrEmpty(input)
        Dim hasUrls = SitemapService.ParseUrlLines(input).Count > 0
        Dim hasDevices = chkPc.Checked OrElse chkTablet.Checked OrElse chkSmartphone.Checked
        Dim outputFolder = If(_outputFolder, String.Empty).Trim()
        Dim baselineFolder = If(txtBaselineFolder.Text, String.Empty).Trim()
        ' A folder counts only if it is non-blank and currently exists on disk.
        Dim hasOutputFolder = Not String.IsNullOrWhiteSpace(outputFolder) AndAlso Directory.Exists(outputFolder)
        Dim hasBaselineFolder = Not String.IsNullOrWhiteSpace(baselineFolder) AndAlso Directory.Exists(baselineFolder)
        Dim hasCompletedCaptures = _tasks.Any(Function(task) task.Status = CaptureTaskStatus.Completed AndAlso
                                                          Not String.IsNullOrWhiteSpace(task.OutputImagePath) AndAlso
                                                          File.Exists(task.OutputImagePath))
        ' Compare-only needs both folders to exist and be distinct after normalization. The output
        ' also needs images, taken either from a completed task whose file still exists or from a
        ' top-level image in the output folder. The completed-task check does not look at which
        ' folder the file is in.
        Dim hasOutputFolderImages = hasBaselineFolder AndAlso hasOutputFolder AndAlso
                                    Not IsSameFolderPath(outputFolder, baselineFolder) AndAlso
                                    (hasCompletedCaptures OrElse HasAnyImageFilesInFolder(outputFolder))

        bbiStart.Enabled = Not _isBusy AndAlso hasUrls AndAlso hasDevices
        bbiCompareOnly.Enabled = Not _isBusy AndAlso hasOutputFolderImages
        ' Cancel stays enabled while busy until cancellation is requested; a busy state with no
        ' token source also leaves it enabled.
        bbiCancel.Enabled = _isBusy AndAlso (_cts Is Nothing OrElse Not _cts.IsCancellationRequested)
        bbiLoadSitemap.Enabled = Not _isBusy
        bbiGenerateGallery.Enabled = Not _isBusy AndAlso hasCompletedCaptures
        bbiOpenOutput.Enabled = Not _isBusy AndAlso hasOutputFolder
        bbiSettings.Enabled = Not _isBusy
        If grpUrlInput.CustomHeaderButtons.Count > 0 Then
            grpUrlInput.CustomHeaderButtons(0).Properties.Enabled = Not _isBusy AndAlso hasInput
        End If

        ' The selection-bound states are recomputed even while busy, using the same
        ' selected-or-focused fallback as the open commands.
        Dim current = If(_selectedTask, TryCast(gvResults.GetFocusedRow(), CaptureTask))
        Dim hasAfterImage = current IsNot Nothing AndAlso
                            Not String.IsNullOrWhiteSpace(current.OutputImagePath) AndAlso
                            File.Exists(current.OutputImagePath)
        Dim hasDiffImage = current IsNot Nothing AndAlso
                           Not String.IsNullOrWhiteSpace(current.DiffImagePath) AndAlso
                           File.Exists(current.DiffImagePath)
        UpdateSelectionBoundMenuStates(hasAfterImage, hasDiffImage)

        ' コンテキストメニュー項目の有効状態を同期
        SyncGridPopupMenuStates(current)
    End Sub

    ''' <summary>フォルダ内に画像ファイルが存在するか確認する（一覧スキャンより軽量）。</summary>
    Private Shared Function HasAnyImageFilesInFolder(folderPath As String) As Boolean
        ' Only top-level files are checked, for the extensions .png, .jpg and .jpeg,
        ' case-insensitively. The search stops at the first match, and a folder that cannot be
        ' enumerated reports False.
        If String.IsNullOrWhiteSpace(folderPath) OrElse Not Directory.Exists(folderPath) Then Return False
        Try
            For Each file In Directory.EnumerateFiles(folderPath)
                Dim ext = Path.GetExtension(file).ToLowerInvariant()
                If ext = ".png" OrElse ext = ".jpg" OrElse ext = ".jpeg" Then Return True
            Next
        Catch
            ' アクセス権限等で列挙できない場合は無視する。
        End Try
        Return False
    End Function

    Private Sub UpdateKpiAndTabs()
        ' diffCount counts tasks that have a baseline and a non-zero pixel difference, whatever
        ' their status. Tasks whose DeviceCode is not "pc", "tb" or "sp" appear in the total but
        ' in no device tab.
        Dim total = _tasks.Count
        Dim done = _tasks.AsEnumerable().Count(Function(t) t.Status = CaptureTaskStatus.Completed)
        Dim diffCount = _tasks.AsEnumerable().Count(Function(t) t.HasBaseline AndAlso t.DiffPixelCount > 0)
        Dim errors = _tasks.AsEnumerable().Count(Function(t) t.Status = CaptureTaskStatus.Failed)

        Dim pcCount = 0
        Dim tbCount = 0
        Dim spCount = 0
        For Each t In _tasks
            Select Case t.DeviceCode
                Case "pc" : pcCount += 1
                Case "tb" : tbCount += 1
                Case "sp" : spCount += 1
            End Select
        Next

        ' KPI ステータスバー
        bsiKpiTotal.Caption = $"対象: {total}件"
        bsiKpiDone.Caption = $"完了: {done}件"
        bsiKpiDiff.Caption = $"差分あり: {diffCount}件"
        bsiKpiError.Caption = $"エラー: {errors}件"

        ' フィルタタブ
        tpFilterAll.Text = $"すべて ({total})"
        tpFilterDiff.Text = $"差分あり ({diffCount})"
        tpFilterPc.Text = $"PC ({pcCount})"
        tpFilterTablet.Text = $"タブレット ({tbCount})"
        tpFilterSmartphone.Text = $"スマホ ({spCount})"
        tpFilterError.Text = $"エラー ({errors})"
    End Sub

    Private Sub RefreshGridSortingAndSelection()
        ' Any user sorting is replaced by the diff rate in descending order. EndSort sits in
        ' Finally so the view is never left with sorting suspended.
        gvResults.BeginSort()
        Try
            gvResults.ClearSorting()
            colDiffRatePercent.SortOrder = ColumnSortOrder.Descending
        Finally
            gvResults.EndSort()
        End Try

        gvResults.RefreshData()

        ' When row 0 is already focused, assigning it again changes nothing, so the preview for
        ' that row is loaded directly; an empty grid loads nothing.
        If gvResults.RowCount > 0 Then
            If gvResults.FocusedRowHandle <> 0 Then
                gvResults.FocusedRowHandle = 0
            Else
                LoadPreviewForTask(TryCast(gvResults.GetRow(0), CaptureTask))
            End If
        End If
    End Sub

    Private Sub DisposeCancellationSource()
        ' The field is cleared after disposal so later null checks treat it as absent and repeated
        ' calls do nothing.
        If _cts IsNot Nothing Then
            _cts.Dispose()
            _cts = Nothing
        End If
    End Sub

    ' =========================================================================
    ' シェル操作 / パス比較ユーティリティ
    ' =========================================================================

    Private Sub OpenPathWithShell(target As String)
        Try
            ' Shell execution lets target be a file, a folder or a URL opened by its associated
            ' handler; failures show a warning naming the target.
            ReleaseStartedProcess(Process.Start(New ProcessStartInfo(target) With {.UseShellExecute = True}))
        Catch ex As Exception
            XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "ファイルまたはURLを開く操作", target),
                                "開けません", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Shared Sub ReleaseStartedProcess(proc As Process)
        ' Process.Start can return Nothing, for example when an existing process handles the
        ' request, so only a real instance is disposed.
        If proc IsNot Nothing Then proc.Dispose()
    End Sub

    Private Shared Function IsSameFolderPath(folderA As String, folderB As String) As Boolean
        ' Blank input returns False. Paths are made absolute, trailing separators are trimmed, and
        ' the comparison ignores case, so "C:\Out\" and "c:\out" match. An invalid path returns
        ' False instead of throwing.
        If String.IsNullOrWhiteSpace(folderA) OrElse String.IsNullOrWhiteSpace(folderB) Then Return False
        Try
            Dim fullA = Path.GetFullPath(folderA.Trim()).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            Dim fullB = Path.GetFullPath(folderB.Trim()).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            Return String.Equals(fullA, fullB, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    Private Shared Function IsFileInFolder(filePath As String, folderPath As String) As Boolean
        ' Only the file's immediate parent is compared, so a file in a subfolder of folderPath
        ' returns False.
        If String.IsNullOrWhiteSpace(filePath) Then Return False
        Try
            Dim parent = Path.GetDirectoryName(Path.GetFullPath(filePath))
            Return IsSameFolderPath(parent, folderPath)
        Catch
            Return False
        End Try
    End Function

    Private Shared Function BuildNewCaptureFolderPath(currentOutputFolder As String) As String
        Dim parentFolder As String = Nothing
        Try
            ' The new folder is a sibling of the current one: "C:\Shots\Capture_A\" has its
            ' separator trimmed and gives the parent "C:\Shots". A Nothing input throws inside the
            ' Try and takes the fallback.
            parentFolder = Path.GetDirectoryName(Path.GetFullPath(currentOutputFolder.Trim()).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
        Catch
            parentFolder = Nothing
        End Try

        ' A drive root has no parent, so it also falls back to a PageCaptureDiffChecker folder
        ' under the user's Personal folder.
        If String.IsNullOrWhiteSpace(parentFolder) Then
            parentFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PageCaptureDiffChecker")
        End If

        ' The name is Capture_ plus the local time to the second. If that folder exists, the
        ' suffixes _2, _3 and so on are tried in turn. The folder is only named here, not created.
        Dim timestamp = DateTime.Now.ToString("yyyyMMdd_HHmmss")
        Dim folderPath = Path.Combine(parentFolder, "Capture_" & timestamp)
        Dim n As Integer = 2
        While Directory.Exists(folderPath)
            folderPath = Path.Combine(parentFolder, "Capture_" & timestamp & "_" & n.ToString())
            n += 1
        End While
        Return folderPath
    End Function

    Private Shared Sub MarkUnfinishedTasksCancelled(tasks As IEnumerable(Of CaptureTask))
        ' Only Pending, Capturing and Comparing become Cancelled; Completed, Failed and already
        ' Cancelled tasks keep their status.
        For Each task In tasks
            If task.Status = CaptureTaskStatus.Pending OrElse
               task.Status = CaptureTaskStatus.Capturing OrElse
               task.Status = CaptureTaskStatus.Comparing Then
                task.Status = CaptureTaskStatus.Cancelled
            End If
        Next
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Designer components are released when disposing, and the base Dispose runs through
        ' Finally even if that release throws.
        Try
            If disposing AndAlso (components IsNot Nothing) Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
