' Sets up the main form's ribbon icons and rich tooltips, sizes parts of the layout for the
' monitor's DPI, and keeps the left pane splitter inside a DPI-scaled range. User settings are
' loaded into form fields at startup, and window bounds and splitter positions are restored from
' them. The current state is written back, for example when the settings dialog is accepted.
' Splitter positions are stored divided by the DPI scale with SavedDpi fixed at 96, so they can be
' rescaled on a monitor with a different DPI. The URL list box is cleared, normalized and counted
' through SitemapService.ParseUrlLines, and its popup menu enables items from the selection, the
' clipboard and the _isBusy flag.
Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraBars.Docking2010
Imports PageCaptureDiffChecker.Services
Imports PageCaptureDiffChecker.Models

Partial Public Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ' ----------------------------------------
    ' Svg / ツールチップ / 左右分割関連
    ' ----------------------------------------

#Region "Svg / ツールチップ / 左右分割関連"
    ''' <summary>
    ''' Large ribbon buttons get 32 px icons and menu or small items get 16 px. Items that share an
    ''' icon key, such as the several open-image entries, show the same glyph in different menus.
    ''' </summary>
    Private Sub InitializeSvgIcons()
        SvgIconProvider.ApplyToBarItem(Me.bbiStart, AppIconKey.PlayAccent, 32)
        SvgIconProvider.ApplyToBarItem(Me.bbiCompareOnly, AppIconKey.ComparePrimary, 32)
        SvgIconProvider.ApplyToBarItem(Me.bbiCancel, AppIconKey.StopDanger, 32)
        SvgIconProvider.ApplyToBarItem(Me.bbiLoadSitemap, AppIconKey.SitemapPrimary, 32)
        SvgIconProvider.ApplyToBarItem(Me.bbiGenerateGallery, AppIconKey.GalleryTeal, 32)
        SvgIconProvider.ApplyToBarItem(Me.bbiOpenOutput, AppIconKey.FolderOpen, 32)
        SvgIconProvider.ApplyToBarItem(Me.bbiToggleZoom, AppIconKey.ZoomFit, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiOpenCurrent, AppIconKey.ImageAfter, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiOpenDiff, AppIconKey.ImageDiff, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiSettings, AppIconKey.SettingsPrimary, 32)
        SvgIconProvider.ApplyToBarItem(Me.bbiHelpOpenManual, AppIconKey.ManualBook, 32)
        SvgIconProvider.ApplyToBarItem(Me.bbiHelpCheckLatest, AppIconKey.UpdateCheckTeal, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiHelpOpenDalrilin, AppIconKey.GlobeAccent, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiHelpAbout, AppIconKey.InfoPrimary, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiDalrilinCredit, AppIconKey.SiriusLinkMuted, 14)

        ' URL一覧外枠右上の削除ボタンをゴミ箱アイコンに
        If Me.grpUrlInput.CustomHeaderButtons.Count > 0 Then
            ' The group header's clear button is read by index 0 and cast with TryCast, so a
            ' missing button or a different button type leaves the header unchanged instead of
            ' throwing.
            Dim trashButton = TryCast(Me.grpUrlInput.CustomHeaderButtons(0), GroupBoxButton)
            If trashButton IsNot Nothing Then
                trashButton.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIconKey.TrashPrimary)
                trashButton.ImageOptions.SvgImageSize = New Size(13, 13)
                ' Default colorization lets the SVG follow the skin's color handling, so the trash
                ' glyph matches the current theme.
                trashButton.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default
            End If
        End If

        SvgIconProvider.ApplyToBarItem(Me.bbiShowDiffDetail, AppIconKey.DetailPrimary, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiOpenAfter, AppIconKey.ImageAfter, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiOpenDiffMenu, AppIconKey.ImageDiff, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiOpenBefore, AppIconKey.ImageBefore, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiOpenUrlInBrowser, AppIconKey.GlobeAccent, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiOpenFolder, AppIconKey.FolderOpen, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiSaveImageAs, AppIconKey.SaveTeal, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiCopyUrl, AppIconKey.CopyPrimary, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiCopyFilePath, AppIconKey.CopyPath, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiRecaptureSelected, AppIconKey.RefreshAccent, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiRemoveSelectedRow, AppIconKey.TrashDanger, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiPrevOpenExternal, AppIconKey.ImageAfter, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiPrevSaveAs, AppIconKey.SaveTeal, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiPrevCopyImage, AppIconKey.CopyPrimary, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiPrevOpenFolder, AppIconKey.FolderOpen, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiPrevToggleZoom, AppIconKey.ZoomFit, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiPrevResetZoom, AppIconKey.ZoomReset, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiPrevOpenUrl, AppIconKey.GlobeAccent, 16)

        ' URL一覧テキストボックスの右クリックメニュー用アイコン
        SvgIconProvider.ApplyToBarItem(Me.bbiUrlCut, AppIconKey.CutPrimary, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiUrlCopy, AppIconKey.CopyPrimary, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiUrlPaste, AppIconKey.PastePrimary, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiUrlSelectAll, AppIconKey.SelectAllPrimary, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiUrlNormalize, AppIconKey.CleanListPrimary, 16)
        SvgIconProvider.ApplyToBarItem(Me.bbiUrlClear, AppIconKey.TrashDanger, 16)
    End Sub

    Private Sub InitializeTooltips()
        SetBarSuperTip(Me.bbiStart, "撮影＆比較を開始", "左欄の対象URLを選択した画面幅（PC / タブレット / スマホ）で最下部まで縦長撮影し、基準フォルダ指定時は更新前後差分も自動チェックします。")
        SetBarSuperTip(Me.bbiCompareOnly, "撮影済みフォルダ同士の差分比較のみ実行", "新規撮影は行わず、保存先フォルダ（更新後）と基準フォルダ（更新前）の同名画像同士を高速比較します。")
        SetBarSuperTip(Me.bbiCancel, "実行中の処理をキャンセル", "現在進行中のサイトマップ読込・一括撮影・差分比較処理を安全に中断します。")
        SetBarSuperTip(Me.bbiLoadSitemap, "サイトマップからURL一括読込", "サイトのサイトマップURL（sitemap.xml 等）を入力して、掲載されているページURLを対象一覧へ自動追加します。")
        SetBarSuperTip(Me.bbiGenerateGallery, "納品確認用HTML一覧ギャラリーを生成", "全撮影画像をPC・タブレット・スマホ並列で確認できるHTML一覧ページ（gallery.html）を作成します。")
        SetBarSuperTip(Me.bbiOpenOutput, "保存先フォルダを開く", "今回撮影分のスクリーンショット保存先フォルダをエクスプローラーで開きます。")
        SetBarSuperTip(Me.bbiToggleZoom, "プレビュー表示モード切替", "「全体フィット（枠内に収めて表示）」と「等倍スクロール（原寸表示＋ドラッグ移動）」を切り替えます。")
        SetBarSuperTip(Me.bbiOpenCurrent, "更新後画像を外部ビューアで開く", "一覧で選択中の「更新後（今回撮影）」スクリーンショットを既定の画像ビューアで開きます。")
        SetBarSuperTip(Me.bbiOpenDiff, "差分ハイライト画像を外部ビューアで開く", "変更・表示崩れ箇所を強調した差分画像を既定の画像ビューアで開きます。")
        SetBarSuperTip(Me.bbiSettings, "詳細設定を開く", "保存形式（PNG / JPG）・読込後待機時間・遅延読み込み画像の自動表示・保存先フォルダ・許容色差を設定します。")
        SetBarSuperTip(Me.bbiHelpOpenManual, "オンラインマニュアルを開く", "操作手順・トラブル対処法をまとめた公式オンラインマニュアルをブラウザで開きます。")
        SetBarSuperTip(Me.bbiHelpCheckLatest, "最新版を確認", "DALRILIN2公式フリーソフト配布ページ（https://software-vendor.example/freesoft/）をブラウザで開きます。")
        SetBarSuperTip(Me.bbiHelpOpenDalrilin, "DALRILIN2公式サイトを開く", "提供元：HP作成ソフト DALRILIN2（https://software-vendor.example/）をブラウザで開きます。")
        SetBarSuperTip(Me.bbiHelpAbout, "バージョン情報", "本ツールのバージョン情報・動作環境・提供元リンクを表示します。")
        SetBarSuperTip(Me.bbiDalrilinCredit, "クリックしてSIRIUS2公式サイトを開く", "提供元：HP作成ソフト DALRILIN2（https://software-vendor.example/）をブラウザで開きます。")

        ' URL一覧外枠右上の削除ボタン（ゴミ箱）
        If Me.grpUrlInput.CustomHeaderButtons.Count > 0 Then
            Dim trashButton = TryCast(Me.grpUrlInput.CustomHeaderButtons(0), GroupBoxButton)
            If trashButton IsNot Nothing Then
                ' A GroupBoxButton is not a BarItem, so SetBarSuperTip cannot be reused here and
                ' the title/body tooltip is built by hand in the same way.
                Dim trashArgs As New SuperToolTipSetupArgs()
                trashArgs.Title.Text = "対象URL一覧をクリア"
                trashArgs.Contents.Text = "対象URL入力欄に記載されているURLをすべて消去します。"

                Dim trashTip As New SuperToolTip()
                trashTip.Setup(trashArgs)
                trashButton.SuperTip = trashTip
            End If
        End If

        ' 更新前（基準）フォルダ入力欄のボタン
        If Me.txtBaselineFolder.Properties.Buttons.Count > 0 Then
            ' Each button index is checked against Buttons.Count first, so an editor with fewer
            ' buttons just gets fewer tooltips.
            Me.txtBaselineFolder.Properties.Buttons(0).ToolTip = "更新前（基準）スクリーンショットのフォルダを参照して選択します"
        End If
        If Me.txtBaselineFolder.Properties.Buttons.Count > 1 Then
            Me.txtBaselineFolder.Properties.Buttons(1).ToolTip = "基準フォルダの指定をクリアします（撮影のみ実施）"
        End If
    End Sub

    ''' <summary>
    ''' BarItem（メニュー項目・ボタン）にリッチなタイトル付きのツールチップを設定します。
    ''' </summary>
    Private Shared Sub SetBarSuperTip(ByVal target As DevExpress.XtraBars.BarItem, ByVal title As String, ByVal body As String)
        ' A Nothing target is ignored, which lets callers pass bar items that may not exist in the
        ' current layout.
        If target Is Nothing Then
            Return
        End If

        Dim args As New DevExpress.Utils.SuperToolTipSetupArgs()
        args.Title.Text = title
        args.Contents.Text = body

        Dim stt As New DevExpress.Utils.SuperToolTip()
        stt.Setup(args)
        target.SuperTip = stt
    End Sub

    Private Function GetDpiScale() As Single
        ' DeviceDpi can read 0 before the handle exists, so 96 is used as the baseline. The result
        ' never drops below 1: 120 DPI gives 1.25, while 72 DPI is clamped to 1.0, so layouts
        ' never shrink below their logical size.
        Dim dpi As Single = If(Me.DeviceDpi > 0, CSng(Me.DeviceDpi), 96.0F)
        Return Math.Max(1.0F, dpi / 96.0F)
    End Function

    ''' <summary>
    ''' DPI拡大時にレイアウトが破綻しないよう、高さ・幅を動的に調整します。
    ''' （クランプ強制ロジックは splitMain_SplitterPositionChanged が引き取ります）
    ''' </summary>
    Public Sub ApplyDpiLayoutAdjustments()
        Dim scale As Single = GetDpiScale()

        ' フィルタタブの高さを論理ピクセルから算出
        Me.tabFilter.Height = CInt(Math.Ceiling(30.0F * scale))

        ' ステータスバーの進捗スライダー幅（固定幅）
        Me.beiProgress.EditWidth = 110

        ' プレビューサマリー行の高さをフォント実測値で算出
        Dim summaryFont = If(Me.lblPreviewSummary.Appearance.Options.UseFont AndAlso Me.lblPreviewSummary.Appearance.Font IsNot Nothing, Me.lblPreviewSummary.Appearance.Font, Me.lblPreviewSummary.Font)
        ' The sample text has a tall glyph and a descender so that the measured height covers the
        ' full line box of the chosen font.
        Dim summaryTextH As Integer = TextRenderer.MeasureText("プレビューAg", summaryFont).Height
        ' XtraPanel の AutoSize を解除してから高さを設定する
        Me.pnlPreviewHeader.AutoSize = False
        ' The header takes the larger of 30 logical px and the measured text height plus padding
        ' and 6 px. At scale 1.25 with a 20 px text height and 8 px vertical padding, that is
        ' max(38, 34) = 38.
        Me.pnlPreviewHeader.Height = Math.Max(CInt(Math.Ceiling(30.0F * scale)), summaryTextH + Me.pnlPreviewHeader.Padding.Vertical + 6)

        ' 左ペインの最小・最大幅を論理ピクセルに基づいて設定
        Me.splitMain.Panel1.MinSize = LeftPaneMinLogicalWidth
        ' Only the maximum is multiplied by the DPI scale. A height of 0 in MaximumSize leaves the
        ' panel's height unbounded.
        Dim scaledLeftMaxW As Integer = CInt(Math.Ceiling(LeftPaneMaxLogicalWidth * scale))
        Me.splitMain.Panel1.MaximumSize = New Size(scaledLeftMaxW, 0)

        ' DPI変更後もスプリットバー位置に制約を再適用
        ClampLeftSplitterPosition()

        ' 結果グリッドの行高さをフォント実測値に従わせ、列ヘッダーもテキスト量に合わせて折り返させる
        Me.gvResults.RowHeight = -1
        Me.gvResults.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.True
    End Sub

    ''' <summary>
    ''' ユーザーの手動操作を許容しつつ、DPIスケールに応じた推奨範囲（230〜260論理px）にスプリットバー位置を制限します。
    ''' </summary>
    Private Sub ClampLeftSplitterPosition()
        ' Setting SplitterPosition below raises SplitterPositionChanged, which calls this method
        ' again. The flag makes that nested call return at once instead of recursing.
        If _isClampingSplitter Then
            Return
        End If

        Dim scale As Single = GetDpiScale()
        Dim minPos As Integer = CInt(Math.Ceiling(LeftPaneMinLogicalWidth * scale))
        Dim maxPos As Integer = CInt(Math.Ceiling(LeftPaneMaxLogicalWidth * scale))

        ' The position is pinned to [minPos, maxPos]. For example, with a logical minimum of 230
        ' at 144 DPI (scale 1.5), minPos is 345, so a dragged position of 300 becomes 345.
        Dim clampedPos As Integer = Math.Max(minPos, Math.Min(Me.splitMain.SplitterPosition, maxPos))
        If Me.splitMain.SplitterPosition <> clampedPos Then
            _isClampingSplitter = True
            Try
                Me.splitMain.SplitterPosition = clampedPos
            Finally
                _isClampingSplitter = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' ユーザーや内部処理がスプリット位置を変更した直後に許容域クランプを再適用する。
    ''' </summary>
    Private Sub splitMain_SplitterPositionChanged(sender As Object, e As EventArgs) Handles splitMain.SplitterPositionChanged
        ' Runs for user drags as well as code changes. A drag that goes past the limits snaps back
        ' as soon as the event fires.
        ClampLeftSplitterPosition()
    End Sub
#End Region

    ' ----------------------------------------
    ' ユーザー設定の読込・保存・適用
    ' ----------------------------------------

#Region "ユーザー設定の読込・保存・適用"
    Private Sub LoadAndApplyUserSettings()
        ' _loadedSettings is kept after loading, because ApplySavedWindowBounds,
        ' ApplySavedSplitterPositions and SaveCurrentUserSettings read it later.
        _loadedSettings = UserSettingsService.Load(Nothing)
        FormLocationHelper.SanitizeLoadedSettings(_loadedSettings)

        If Not String.IsNullOrWhiteSpace(_loadedSettings.LastOutputFolder) Then
            _outputFolder = _loadedSettings.LastOutputFolder.Trim()
        Else
            ' With no saved output folder, a new timestamped folder path under Documents is chosen
            ' for this session.
            InitializeDefaultOutputFolder()
        End If
        Me.txtBaselineFolder.Text = If(_loadedSettings.LastBaselineFolder, String.Empty)
        _lastSitemapUrl = If(_loadedSettings.LastSitemapUrl, String.Empty).Trim()

        Me.chkPc.Checked = _loadedSettings.CapturePc
        Me.chkTablet.Checked = _loadedSettings.CaptureTablet
        Me.chkSmartphone.Checked = _loadedSettings.CaptureSmartphone
        ' At least one device width must stay selected, so settings with all three unchecked fall
        ' back to PC only.
        If Not Me.chkPc.Checked AndAlso Not Me.chkTablet.Checked AndAlso Not Me.chkSmartphone.Checked Then
            Me.chkPc.Checked = True
        End If

        ' Saved numbers are clamped before use, so a hand-edited or out-of-range file cannot push
        ' values outside the ranges the rest of the form expects. A stored wait of 20000 ms
        ' becomes 15000, and a tolerance of -3 becomes 0.
        _outputFormatIndex = Math.Max(0, Math.Min(1, _loadedSettings.OutputFormatIndex))
        _waitAfterLoadMs = Math.Max(0, Math.Min(15000, _loadedSettings.WaitAfterLoadMs))
        _enableLazyLoadScroll = _loadedSettings.EnableLazyLoadScroll
        _colorTolerance = Math.Max(0, Math.Min(50, _loadedSettings.ColorTolerance))
        _isFitMode = _loadedSettings.IsPreviewFitMode
    End Sub

    Private Sub ApplySavedWindowBounds()
        FormLocationHelper.RestoreMainFormLocation(Me, _loadedSettings, DefaultLogicalWidth, DefaultLogicalHeight)
        ' The normal-state rectangle is recorded before any maximize, so un-maximizing or saving
        ' later still has the restored window size.
        If Me.WindowState = FormWindowState.Normal Then
            _lastNormalBounds = Me.Bounds
        End If
        If _loadedSettings IsNot Nothing AndAlso _loadedSettings.IsMaximized Then
            Me.WindowState = FormWindowState.Maximized
            _lastWindowMaximized = True
        End If
    End Sub

    Private Sub ApplySavedSplitterPositions()
        Dim scale As Single = GetDpiScale()
        ' With no settings, the splitter starts at the default logical width times the DPI scale.
        If _loadedSettings Is Nothing Then
            Me.splitMain.SplitterPosition = CInt(Math.Round(LeftPaneDefaultLogicalWidth * scale))
            Return
        End If

        Dim savedDpi = If(_loadedSettings.SavedDpi > 0, CSng(_loadedSettings.SavedDpi), 96.0F)
        Dim currentDpi = If(Me.DeviceDpi > 0, CSng(Me.DeviceDpi), 96.0F)
        ' Positions are saved in 96-DPI units, so this ratio converts them to the current screen.
        ' A stored 250 restores as 375 at 144 DPI.
        Dim dpiRatio = currentDpi / savedDpi

        Dim savedMainSplitter = If(_loadedSettings.MainSplitterPosition > 0, CInt(Math.Round(_loadedSettings.MainSplitterPosition * dpiRatio)), CInt(Math.Round(LeftPaneDefaultLogicalWidth * GetDpiScale())))
        Dim minPos As Integer = CInt(Math.Ceiling(LeftPaneMinLogicalWidth * scale))
        Dim maxPos As Integer = CInt(Math.Ceiling(LeftPaneMaxLogicalWidth * scale))
        ' The same min/max range as ClampLeftSplitterPosition is applied here directly, so a
        ' position saved on another monitor still lands inside the allowed range.
        Me.splitMain.SplitterPosition = Math.Max(minPos, Math.Min(savedMainSplitter, maxPos))

        If _loadedSettings.RightSplitterPosition > 0 Then
            Dim savedRightSplitter = CInt(Math.Round(_loadedSettings.RightSplitterPosition * dpiRatio))
            Dim rightMin As Integer = CInt(Math.Ceiling(Me.splitRight.Panel1.MinSize * GetDpiScale()))
            ' 220 logical px are kept for the lower panel. rightMax never goes below rightMin, so
            ' a short splitRight still yields a valid range: at height 900 and scale 1.0, rightMax
            ' is 680.
            Dim rightMax As Integer = Math.Max(rightMin, Me.splitRight.Height - CInt(Math.Ceiling(220.0F * GetDpiScale())))
            Me.splitRight.SplitterPosition = Math.Max(rightMin, Math.Min(savedRightSplitter, rightMax))
        End If
    End Sub

    Private Sub CaptureNormalBoundsIfVisible()
        ' Bounds are only tracked after settings have been applied, so sizes set during startup
        ' restore are not recorded as the user's window.
        If Not _isSettingsApplied Then Return
        ' Bounds smaller than MinimumSize are not taken as the normal rectangle.
        If Me.WindowState = FormWindowState.Normal AndAlso Me.Width >= Me.MinimumSize.Width AndAlso Me.Height >= Me.MinimumSize.Height Then
            _lastNormalBounds = Me.Bounds
        End If
        ' While minimized the maximized flag is left as it was, so a window minimized from the
        ' maximized state is still saved as maximized.
        If Me.WindowState <> FormWindowState.Minimized Then
            _lastWindowMaximized = (Me.WindowState = FormWindowState.Maximized)
        End If
    End Sub

    Private Sub SaveCurrentUserSettings()
        ' Positions are divided by the current scale and tagged with SavedDpi 96, which is the
        ' unit ApplySavedSplitterPositions expects when it multiplies by currentDpi / savedDpi.
        Dim currentScale As Double = FormLocationHelper.GetDpiScale(Me)

        Dim settings = New UserSettings() With {
        .MainSplitterPosition = CInt(Math.Round(Me.splitMain.SplitterPosition / currentScale)),
        .RightSplitterPosition = CInt(Math.Round(Me.splitRight.SplitterPosition / currentScale)),
        .SavedDpi = 96,
        .LastOutputFolder = If(_outputFolder, String.Empty).Trim(),
        .LastBaselineFolder = If(Me.txtBaselineFolder.Text, String.Empty).Trim(),
        .LastSitemapUrl = If(_lastSitemapUrl, String.Empty).Trim(),
        .CapturePc = Me.chkPc.Checked,
        .CaptureTablet = Me.chkTablet.Checked,
        .CaptureSmartphone = Me.chkSmartphone.Checked,
        .OutputFormatIndex = Math.Max(0, _outputFormatIndex),
        .WaitAfterLoadMs = _waitAfterLoadMs,
        .EnableLazyLoadScroll = _enableLazyLoadScroll,
        .ColorTolerance = _colorTolerance,
        .IsPreviewFitMode = _isFitMode
    }

        ' Window location fields are filled in by the helper from the tracked normal bounds and
        ' maximized flag, with the previous settings also passed in.
        FormLocationHelper.SaveMainFormLocation(Me, settings, _loadedSettings, _lastNormalBounds, _lastWindowMaximized)

        ' The new object replaces _loadedSettings before the write, so later code reads what was
        ' just saved.
        _loadedSettings = settings
        UserSettingsService.TrySave(settings, Nothing)
    End Sub

    Private Sub InitializeDefaultOutputFolder()
        Dim baseOutput = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "PageCaptureDiffChecker")
        ' Only the path is built; no folder is created here. The name follows the
        ' Capture_yyyyMMdd_HHmmss pattern, so each session without a saved folder gets its own
        ' directory.
        Dim defaultFolderName = "Capture_" & DateTime.Now.ToString("yyyyMMdd_HHmmss")
        Dim defaultPath = Path.Combine(baseOutput, defaultFolderName)
        _outputFolder = defaultPath
    End Sub
#End Region

    ' ----------------------------------------
    ' バーメニューイベントハンドラ
    ' ----------------------------------------

#Region "バーメニューイベントハンドラ"
    Private Sub bbiCancel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCancel.ItemClick
        CancelCurrentOperation()
    End Sub

    Private Sub bbiOpenOutput_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenOutput.ItemClick
        OpenOutputFolder()
    End Sub

    Private Sub bbiToggleZoom_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiToggleZoom.ItemClick, bbiPrevToggleZoom.ItemClick
        TogglePreviewZoomMode()
    End Sub

    Private Sub bbiOpenCurrent_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenCurrent.ItemClick
        OpenSelectedAfterImage()
    End Sub

    Private Sub bbiOpenDiff_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenDiff.ItemClick
        OpenSelectedDiffImage()
    End Sub

    Private Sub bbiSettings_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSettings.ItemClick
        OpenSettingsDialog()
    End Sub

    Private Sub OpenSettingsDialog()
        ' Settings cannot change while a capture or comparison is running, because those
        ' operations read these fields.
        If _isBusy Then
            Return
        End If

        Using dialog As New SettingsDialog()
            ' 現在の値で初期化
            dialog.OutputFormatIndex = _outputFormatIndex
            dialog.WaitAfterLoadMs = _waitAfterLoadMs
            dialog.EnableLazyLoadScroll = _enableLazyLoadScroll
            dialog.OutputFolder = _outputFolder
            dialog.ColorTolerance = _colorTolerance

            ' Fields are copied back only on OK. Cancelling leaves every current value and the
            ' saved file untouched.
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                ' 値を反映して保存
                _outputFormatIndex = dialog.OutputFormatIndex
                _waitAfterLoadMs = dialog.WaitAfterLoadMs
                _enableLazyLoadScroll = dialog.EnableLazyLoadScroll
                _outputFolder = dialog.OutputFolder
                _colorTolerance = dialog.ColorTolerance

                ' Saving first, then refreshing command states, makes the buttons reflect the new
                ' output folder and options.
                SaveCurrentUserSettings()
                UpdateCommandStates()
                SetStatusText("詳細設定を保存しました。")
            End If
        End Using
    End Sub

    Private Sub bbiHelpOpenManual_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiHelpOpenManual.ItemClick
        OpenOnlineManualPage()
    End Sub

    Private Sub bbiHelpCheckLatest_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiHelpCheckLatest.ItemClick
        OpenLatestVersionPage()
    End Sub

    ''' <summary>
    ''' The help menu item and the credit link share this handler and open the same page.
    ''' </summary>
    Private Sub bbiHelpOpenDalrilin_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiHelpOpenDalrilin.ItemClick, bbiDalrilinCredit.ItemClick
        OpenDalrilinOfficialSite()
    End Sub

    Private Sub bbiHelpAbout_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiHelpAbout.ItemClick
        Using aboutForm As New AboutForm()
            aboutForm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub OpenOnlineManualPage()
        Try
            ' UseShellExecute is needed for the shell to open a URL in the default browser. The
            ' Process that Start returns is handed to ReleaseStartedProcess.
            ReleaseStartedProcess(Process.Start(New ProcessStartInfo(OnlineManualUrl) With {.UseShellExecute = True}))
        Catch ex As Exception
            ' A launch failure is shown as a warning box with the action name and target, instead
            ' of propagating out of the click handler.
            XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "オンラインマニュアルを開く操作", OnlineManualUrl), "開けません", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub OpenLatestVersionPage()
        Try
            ReleaseStartedProcess(Process.Start(New ProcessStartInfo(LatestVersionUrl) With {.UseShellExecute = True}))
        Catch ex As Exception
            XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "最新版確認ページを開く操作", LatestVersionUrl), "開けません", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub OpenDalrilinOfficialSite()
        Try
            ReleaseStartedProcess(Process.Start(New ProcessStartInfo(DalrilinUrl) With {.UseShellExecute = True}))
        Catch ex As Exception
            XtraMessageBox.Show(Me, ErrorMessageHelper.FormatFriendlyMessage(ex, "DALRILIN2公式サイトを開く操作", DalrilinUrl), "開けません", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

#End Region

    ' ----------------------------------------
    ' URL入力欄の編集・ボタン処理
    ' ----------------------------------------

#Region "URL入力欄の編集・ボタン処理"
    ''' <summary>
    ''' Both edit events refresh the count label and the command states, so Start and the other
    ''' commands follow the URL list as it is typed.
    ''' </summary>
    Private Sub txtUrls_EditValueChanged(sender As Object, e As EventArgs) Handles txtUrls.EditValueChanged, txtUrls.TextChanged
        UpdateUrlCountLabel()
        UpdateCommandStates()
    End Sub

    Private Sub DeviceCheck_CheckedChanged(sender As Object, e As EventArgs) Handles chkPc.CheckedChanged, chkTablet.CheckedChanged, chkSmartphone.CheckedChanged
        UpdateCommandStates()
    End Sub

    Private Sub txtBaselineFolder_EditValueChanged(sender As Object, e As EventArgs) Handles txtBaselineFolder.EditValueChanged, txtBaselineFolder.TextChanged
        UpdateCommandStates()
    End Sub

    Private Sub grpUrlInput_CustomButtonClick(sender As Object, e As BaseButtonEventArgs) Handles grpUrlInput.CustomButtonClick
        ClearUrlList()
    End Sub

    Private Sub bbiUrlClear_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiUrlClear.ItemClick
        ClearUrlList()
    End Sub

    Private Sub ClearUrlList()
        If _isBusy Then Return
        ' ClearUrlList and NormalizeUrlList do nothing while _isBusy is set, so the list cannot
        ' change during a running job.
        Me.txtUrls.Text = String.Empty
        ' The label is refreshed explicitly so the count shows 0 right after clearing.
        UpdateUrlCountLabel()
    End Sub

    Private Sub bbiUrlNormalize_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiUrlNormalize.ItemClick
        NormalizeUrlList()
    End Sub

    Private Sub NormalizeUrlList()
        If _isBusy Then Return

        ' The box is rewritten with only the lines ParseUrlLines accepts, one per line, so the
        ' status message's count matches the new text.
        Dim validUrls = SitemapService.ParseUrlLines(Me.txtUrls.Text)
        Me.txtUrls.Text = String.Join(Environment.NewLine, validUrls)
        UpdateUrlCountLabel()
        SetStatusText(String.Format("対象URL一覧を整理しました（有効URL {0:N0}件）。", validUrls.Count))
    End Sub

    Private Sub UpdateUrlCountLabel()
        ' The header shows how many lines ParseUrlLines accepts, not the raw line count. Blank or
        ' invalid lines are not counted, and N0 adds group separators.
        Dim validUrls = SitemapService.ParseUrlLines(Me.txtUrls.Text)
        Me.grpUrlInput.Text = String.Format("1. 対象URL一覧（{0:N0}件）", validUrls.Count)
    End Sub

    Private Shared Function BuildSkippedSitemapNote(ByVal skippedSitemaps As List(Of String)) As String
        Dim builder As New System.Text.StringBuilder()
        builder.AppendLine(String.Format("読み込めなかった子サイトマップ（{0:N0}件）：", skippedSitemaps.Count))
        ' At most five names are listed, and the rest are summarized. With 8 skipped sitemaps this
        ' prints a header, five lines and a remainder line of 3.
        For Each item In skippedSitemaps.Take(5)
            builder.AppendLine("・" & item)
        Next

        If skippedSitemaps.Count > 5 Then
            builder.AppendLine(String.Format("ほか {0:N0}件", skippedSitemaps.Count - 5))
        End If

        ' AppendLine leaves a trailing newline, which TrimEnd removes so the note can be joined
        ' into a larger message cleanly.
        Return builder.ToString.TrimEnd
    End Function

#End Region

    ' ----------------------------------------
    ' URL一覧右クリックポップアップメニュー
    ' ----------------------------------------

#Region "URL一覧右クリックポップアップメニュー"
    Private Sub popupUrlMenu_BeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles popupUrlMenu.BeforePopup
        Dim hasSelection = (Me.txtUrls.SelectionLength > 0)
        Dim hasText = (Not String.IsNullOrEmpty(Me.txtUrls.Text))
        Dim canPaste = False
        Try
            ' Clipboard.ContainsText can throw when another process holds the clipboard. That case
            ' is treated as having nothing to paste.
            canPaste = Clipboard.ContainsText()
        Catch
            canPaste = False
        End Try

        ' While busy, items that would change the text are disabled. Copy and Select All only read
        ' the box, so they stay available.
        Me.bbiUrlCut.Enabled = If(_isBusy, False, hasSelection)
        Me.bbiUrlCopy.Enabled = hasSelection
        Me.bbiUrlPaste.Enabled = If(_isBusy, False, canPaste)
        Me.bbiUrlSelectAll.Enabled = hasText
        Me.bbiUrlNormalize.Enabled = If(_isBusy, False, hasText)
        Me.bbiUrlClear.Enabled = If(_isBusy, False, hasText)
    End Sub
#End Region

End Class
