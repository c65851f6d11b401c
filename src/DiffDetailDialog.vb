' Shows one capture task in a detail dialog with its URL, metadata, a severity badge and
' before/after/diff images, plus buttons that open those files, their folder or the page URL. The
' constructor fills the labels and button states first, then loads each image once into memory.
' Each image goes into both a small and a large picture edit, and then the current zoom mode is
' applied. On Load the buttons, footer and form width are resized to fit their text. On FormClosed
' the shared images are disposed. `_isFitMode` is the only state that changes after construction,
' flipped by the toggle button.
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports PageCaptureDiffChecker.Services

Public Class DiffDetailDialog
    Inherits XtraForm

    ''' <summary>
    ''' May be Nothing; every method that reads it checks first and then does nothing.
    ''' </summary>
    Private ReadOnly _task As Models.CaptureTask
    ''' <summary>
    ''' True selects Zoom (whole image fitted) and False selects Clip (actual size); the constructor
    ''' overwrites the default with `initialFitMode`.
    ''' </summary>
    Private _isFitMode As Boolean = True

    Public Sub New(task As Models.CaptureTask, initialFitMode As Boolean)
        InitializeComponent()
        AppIconHelper.ApplyAppIcon(Me)
        _task = task
        _isFitMode = initialFitMode

        SvgIconProvider.ApplyToButton(btnOpenDiff, AppIconKey.ImageDiff, 14)
        SvgIconProvider.ApplyToButton(btnOpenAfter, AppIconKey.ImageAfter, 14)
        SvgIconProvider.ApplyToButton(btnOpenBefore, AppIconKey.ImageBefore, 14)
        SvgIconProvider.ApplyToButton(btnOpenFolder, AppIconKey.FolderOpen, 14)
        SvgIconProvider.ApplyToButton(btnOpenUrl, AppIconKey.GlobeAccent, 14)

        ' 初期データのバインドと表示処理
        BindTaskInfo()
        ' Images must be loaded before the next line, because the toggle is enabled only when at
        ' least one edit actually received an image, not merely when a file exists.
        LoadImages()
        btnToggleZoom.Enabled = picBefore.Image IsNot Nothing OrElse picAfter.Image IsNot Nothing OrElse picDiff.Image IsNot Nothing
        ' Runs even when no image loaded, because it also sets the toggle's text and icon.
        ApplyZoomMode()
    End Sub

    Private Sub DiffDetailDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The toggle is sized against the clip-mode label passed explicitly, while the other
        ' buttons pass Nothing.
        FormLocationHelper.EnsureButtonFitsText(btnToggleZoom, "表示：等倍スクロール")
        FormLocationHelper.EnsureButtonFitsText(btnOpenDiff, Nothing)
        FormLocationHelper.EnsureButtonFitsText(btnOpenAfter, Nothing)
        FormLocationHelper.EnsureButtonFitsText(btnOpenBefore, Nothing)
        FormLocationHelper.EnsureButtonFitsText(btnOpenFolder, Nothing)
        FormLocationHelper.EnsureButtonFitsText(btnOpenUrl, Nothing)
        FormLocationHelper.EnsureButtonFitsText(btnClose, Nothing)
        ' The footer only grows: for example, a 30 px tallest button with 8 px top and bottom
        ' padding needs 30 + 16 + 6 = 52 px.
        pnlFooter.Height = Math.Max(pnlFooter.Height, Math.Max(btnToggleZoom.Height, btnClose.Height) + pnlFooter.Padding.Vertical + 6)
        PerformLayout()

        ' Width needed is the left action flow's preferred width plus the close button, horizontal
        ' padding and a 28 px margin; the client area is widened, never narrowed.
        Dim requiredClientWidth As Integer = flpLeftActions.PreferredSize.Width + btnClose.Width + pnlFooter.Padding.Horizontal + 28
        If requiredClientWidth > ClientSize.Width Then
            ClientSize = New Size(requiredClientWidth, ClientSize.Height)
        End If
        ' Raising the minimum width to the current width stops the user shrinking the form until
        ' buttons overlap.
        If Width > MinimumSize.Width Then
            MinimumSize = New Size(Width, MinimumSize.Height)
        End If

        ' Positioning happens after all resizing so the placement uses the final size.
        FormLocationHelper.ApplyChildFormLocation(Me, Owner)
    End Sub

    Private Sub DiffDetailDialog_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        DisposeImages()
    End Sub

    Private Sub BindTaskInfo()
        If _task Is Nothing Then Return

        ' The title repeats the device label and URL so several open dialogs can be told apart.
        Text = $"差分詳細・画像比較 - [{_task.DeviceShortLabel}] {_task.Url}"
        lblTitleUrl.Text = _task.Url

        Dim captureAtText As String = If(_task.CapturedAt.HasValue, _task.CapturedAt.Value.ToString("yyyy/MM/dd HH:mm:ss"), "-")
        lblMetaLine.Text = $"画面幅：{_task.DeviceName}  |  状態：{_task.StatusText}  |  撮影日時：{captureAtText}"

        ' The diff rate is appended only when a baseline exists; otherwise the judgment text
        ' stands alone.
        lblBadge.Text = If(_task.HasBaseline, $"{_task.DiffJudgment} ({_task.DiffRateDisplay})", _task.DiffJudgment)
        ApplyBadgeStyle(_task.Severity)

        lblDiffPixelsValue.Text = _task.DiffPixelText

        Dim sizeWarning As String = If(_task.HasSizeChange, " 【ページサイズ変化あり】", String.Empty)
        lblSizeValue.Text = _task.DimensionsText & sizeWarning

        lblAfterPathValue.Text = If(String.IsNullOrWhiteSpace(_task.OutputImagePath), "-", _task.OutputImagePath)
        lblBeforePathValue.Text = If(String.IsNullOrWhiteSpace(_task.BaselineImagePath), "（未指定・基準なし）", _task.BaselineImagePath)

        Dim showError As Boolean = Not String.IsNullOrWhiteSpace(_task.ErrorMessage)
        lblErrorCaption.Visible = showError
        lblErrorValue.Visible = showError
        lblErrorValue.Text = If(showError, _task.ErrorMessage, String.Empty)

        ' These existence checks run once at bind time; the click handlers check again because
        ' files can change while the dialog is open.
        Dim hasDiff As Boolean = Not String.IsNullOrWhiteSpace(_task.DiffImagePath) AndAlso File.Exists(_task.DiffImagePath)
        Dim hasAfter As Boolean = Not String.IsNullOrWhiteSpace(_task.OutputImagePath) AndAlso File.Exists(_task.OutputImagePath)
        Dim hasBefore As Boolean = Not String.IsNullOrWhiteSpace(_task.BaselineImagePath) AndAlso File.Exists(_task.BaselineImagePath)
        Dim normalizedUrl As String = String.Empty
        ' The URL button needs the URL to differ (case-insensitively) from the file name and to
        ' pass `TryNormalizeUrl`.
        Dim canOpenUrl As Boolean = Not String.Equals(_task.Url, _task.FileName, StringComparison.OrdinalIgnoreCase) AndAlso SitemapService.TryNormalizeUrl(_task.Url, normalizedUrl)

        btnOpenDiff.Enabled = hasDiff
        btnOpenAfter.Enabled = hasAfter
        btnOpenBefore.Enabled = hasBefore
        ' `Path.GetDirectoryName` returns Nothing for a root path, and `Directory.Exists(Nothing)`
        ' is False, so the button stays disabled then.
        btnOpenFolder.Enabled = Not String.IsNullOrWhiteSpace(_task.OutputImagePath) AndAlso Directory.Exists(Path.GetDirectoryName(_task.OutputImagePath))
        btnOpenUrl.Enabled = canOpenUrl
    End Sub

    ''' <summary>
    ''' Major and Failed share one colour pair; any other value not listed falls to the neutral pair
    ''' in Case Else.
    ''' </summary>
    Private Sub ApplyBadgeStyle(severity As Models.DiffSeverity)
        Select Case severity
            Case Models.DiffSeverity.Major, Models.DiffSeverity.Failed
                lblBadge.Appearance.BackColor = Color.FromArgb(254, 242, 242)
                lblBadge.Appearance.ForeColor = Color.FromArgb(185, 28, 28)
            Case Models.DiffSeverity.Minor
                lblBadge.Appearance.BackColor = Color.FromArgb(255, 251, 235)
                lblBadge.Appearance.ForeColor = Color.FromArgb(180, 83, 9)
            Case Models.DiffSeverity.NoChange
                lblBadge.Appearance.BackColor = Color.FromArgb(240, 253, 250)
                lblBadge.Appearance.ForeColor = Color.FromArgb(15, 118, 110)
            Case Else
                lblBadge.Appearance.BackColor = Color.FromArgb(241, 245, 249)
                lblBadge.Appearance.ForeColor = Color.FromArgb(27, 58, 92)
        End Select
    End Sub

    ''' <summary>
    ''' One Image instance is shared by each small/large pair, which is why `DisposeImages` removes
    ''' duplicates; a missing file or failed load leaves both edits empty.
    ''' </summary>
    Private Sub LoadImages()
        If _task Is Nothing Then Return
        If Not String.IsNullOrWhiteSpace(_task.BaselineImagePath) AndAlso File.Exists(_task.BaselineImagePath) Then
            Dim beforeImage = TryLoadImage(_task.BaselineImagePath)
            picBefore.Image = beforeImage
            picLargeBefore.Image = beforeImage
        End If

        If Not String.IsNullOrWhiteSpace(_task.OutputImagePath) AndAlso File.Exists(_task.OutputImagePath) Then
            Dim afterImage = TryLoadImage(_task.OutputImagePath)
            picAfter.Image = afterImage
            picLargeAfter.Image = afterImage
        End If

        If Not String.IsNullOrWhiteSpace(_task.DiffImagePath) AndAlso File.Exists(_task.DiffImagePath) Then
            Dim diffImage = TryLoadImage(_task.DiffImagePath)
            picDiff.Image = diffImage
            picLargeDiff.Image = diffImage
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole file into memory (retrying through the helper if it is locked) and copies it
    ''' into a new Bitmap. This is needed because a GDI+ image from `FromStream` needs its stream
    ''' kept open, while the copy does not. Both the stream and the source image can therefore be
    ''' disposed here. Any exception returns Nothing.
    ''' </summary>
    Private Shared Function TryLoadImage(filePath As String) As Image
        Try
            Dim bytes = ErrorMessageHelper.ExecuteWithFileLockRetry(Function() File.ReadAllBytes(filePath), 2, 250)
            Using stream As Stream = New MemoryStream(bytes)
                ' With validation off, corrupt data may only fail during the Bitmap copy, which
                ' the same Catch handles.
                Using sourceImage As Image = Image.FromStream(stream, useEmbeddedColorManagement:=False, validateImageData:=False)
                    Return New Bitmap(sourceImage)
                End Using
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each edit is cleared before anything is disposed so no control ever paints a disposed image.
    ''' `List.Contains` compares Image references, so a shared instance is disposed exactly once.
    ''' </summary>
    Private Sub DisposeImages()
        Dim pictureEdits() As PictureEdit = {picBefore, picAfter, picDiff, picLargeBefore, picLargeAfter, picLargeDiff}
        Dim disposables As New List(Of Image)

        For Each edit In pictureEdits
            If edit IsNot Nothing Then
                Dim img = edit.Image
                edit.Image = Nothing
                If img IsNot Nothing AndAlso Not disposables.Contains(img) Then disposables.Add(img)
            End If
        Next

        For Each img In disposables
            img.Dispose()
        Next
    End Sub

    Private Sub ApplyZoomMode()
        ' Zoom fits the whole image into the edit; Clip draws it at actual size.
        Dim targetMode = If(_isFitMode, PictureSizeMode.Zoom, PictureSizeMode.Clip)
        ' The label names the mode now in effect, not the one a click would switch to.
        btnToggleZoom.Text = If(_isFitMode, "表示：全体フィット", "表示：等倍スクロール")
        SvgIconProvider.ApplyToButton(btnToggleZoom, If(_isFitMode, AppIconKey.ZoomFit, AppIconKey.ZoomActual), 14)

        picBefore.Properties.SizeMode = targetMode
        picAfter.Properties.SizeMode = targetMode
        picDiff.Properties.SizeMode = targetMode
        picLargeDiff.Properties.SizeMode = targetMode
        picLargeAfter.Properties.SizeMode = targetMode
        picLargeBefore.Properties.SizeMode = targetMode
    End Sub

    Private Sub btnToggleZoom_Click(sender As Object, e As EventArgs) Handles btnToggleZoom.Click
        _isFitMode = Not _isFitMode
        ApplyZoomMode()
    End Sub

    Private Sub btnOpenDiff_Click(sender As Object, e As EventArgs) Handles btnOpenDiff.Click
        ' `File.Exists` returns False for Nothing or an empty path, so a task without this image
        ' does nothing.
        If _task IsNot Nothing AndAlso File.Exists(_task.DiffImagePath) Then OpenTarget(_task.DiffImagePath)
    End Sub

    Private Sub btnOpenAfter_Click(sender As Object, e As EventArgs) Handles btnOpenAfter.Click
        If _task IsNot Nothing AndAlso File.Exists(_task.OutputImagePath) Then OpenTarget(_task.OutputImagePath)
    End Sub

    Private Sub btnOpenBefore_Click(sender As Object, e As EventArgs) Handles btnOpenBefore.Click
        If _task IsNot Nothing AndAlso File.Exists(_task.BaselineImagePath) Then OpenTarget(_task.BaselineImagePath)
    End Sub

    Private Sub btnOpenFolder_Click(sender As Object, e As EventArgs) Handles btnOpenFolder.Click
        ' With no output path there is neither a file to select nor a folder to open.
        If _task Is Nothing OrElse String.IsNullOrWhiteSpace(_task.OutputImagePath) Then Return

        Try
            If File.Exists(_task.OutputImagePath) Then
                ' Explorer's `/select` switch opens the folder with the file highlighted; the path
                ' is quoted so spaces survive.
                Dim proc As Process = Process.Start(New ProcessStartInfo("explorer.exe", $"/select,""{_task.OutputImagePath}""") With {
                    .UseShellExecute = True
                })
                ' `Process.Start` can return Nothing when the shell reuses an existing process,
                ' hence the null-conditional dispose, which only releases the handle.
                proc?.Dispose()
                Return
            End If

            ' Fallback when the file is gone: open just its folder if that still exists.
            Dim folderPath As String = Path.GetDirectoryName(_task.OutputImagePath)
            If Not String.IsNullOrEmpty(folderPath) AndAlso Directory.Exists(folderPath) Then
                OpenTarget(folderPath)
            End If
        Catch ex As Exception
            XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "フォルダを開く操作", _task.OutputImagePath), "開けません", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnOpenUrl_Click(sender As Object, e As EventArgs) Handles btnOpenUrl.Click
        If _task IsNot Nothing Then
            Dim normalizedUrl As String = String.Empty
            ' The URL is normalized again at click time rather than reusing the bind-time result.
            If SitemapService.TryNormalizeUrl(_task.Url, normalizedUrl) Then
                OpenTarget(normalizedUrl)
            End If
        End If
    End Sub

    Private Sub OpenTarget(target As String)
        Try
            ' Shell execution opens a file in its associated program, a folder in Explorer, and a
            ' URL in the default browser; a failure becomes a warning box instead of an unhandled
            ' exception.
            Dim proc As Process = Process.Start(New ProcessStartInfo(target) With {.UseShellExecute = True})
            proc?.Dispose()
        Catch ex As Exception
            XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "ファイルまたはURLを開く操作", target), "開けません", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
End Class
