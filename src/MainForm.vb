' Main window of a tool that captures web pages and compares the captures. The constructor binds
' the `_tasks` list of `CaptureTask` rows to the results grid, loads user settings, and then
' refreshes the labels, preview panels and command states in a fixed order. The Load handler
' restores saved window bounds, adjusts the layout, places the splitters, and only then marks the
' settings as applied. Shown reports in the status bar whether the WebView2 runtime is installed
' and whether the network is reachable. FormClosing asks for confirmation while work is running,
' cancels it, saves settings, and releases the capture service and the token source.
Imports System.ComponentModel
Imports System.Net.Http
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports PageCaptureDiffChecker.Models
Imports PageCaptureDiffChecker.Services

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainForm

    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "定数"

    '// アプリケーション固定定数（公式サイトURL）
    Private Const DalrilinUrl As String = "https://www.vendor.example/"
    Private Const LatestVersionUrl As String = "https://www.vendor.example/freesoft/"
    Private Const OnlineManualUrl As String = "https://www.vendor.example/help/page-capture-diff.html"
    Private Const WebView2DownloadUrl As String = "https://developer.microsoft.com/ja-jp/microsoft-edge/webview2/"

    '// デフォルトのウィンドウ基準ロジカルサイズと左ペイン幅
    Private Const DefaultLogicalWidth As Integer = 1020
    ''' <summary>
    ''' These are the logical base window size and left pane widths; the default pane width of 245
    ''' lies inside the allowed range of 230 to 260 given by the minimum and maximum below.
    ''' </summary>
    Private Const DefaultLogicalHeight As Integer = 780
    Private Const LeftPaneMinLogicalWidth As Integer = 230
    Private Const LeftPaneDefaultLogicalWidth As Integer = 245
    Private Const LeftPaneMaxLogicalWidth As Integer = 260

#End Region

#Region "フィールド"

    '// 撮影結果一覧に表示するキャプチャタスク（データソース）
    Private ReadOnly _tasks As BindingList(Of CaptureTask) = New BindingList(Of CaptureTask)()

    '// スクリーンショット撮影を実行するサービス
    Private _captureService As CaptureService

    '// 処理をキャンセルするためのキャンセルトークン発行源
    Private _cts As CancellationTokenSource

    '// 現在処理が実行中かどうか
    Private _isBusy As Boolean

    '// プレビュー画像を領域にフィットさせるモードかどうか
    Private _isFitMode As Boolean = True

    '// 撮影結果一覧で選択中のタスク
    Private _selectedTask As CaptureTask

    '// プレビュー画像パネルに現在表示している画像の種別
    Private _activePreviewKind As PreviewImageKind = PreviewImageKind.None

    '// 現在アクティブな大型プレビュー用エディタ
    Private _activePreviewEditor As PictureEdit

    '// アプリケーション起動時にファイルから読み込まれたユーザー設定
    Private _loadedSettings As UserSettings

    '// フォームが最大化されていない（復元済み）時の位置とサイズ（ロジカルピクセル）
    Private _lastNormalBounds As Rectangle

    '// 直近のウィンドウが最大化状態であったかどうか
    Private _lastWindowMaximized As Boolean

    '// ロード時の設定適用が完了したかを保持するフラグ
    Private _isSettingsApplied As Boolean

    '// スプリッターのクランプ適用中かどうかを保持するフラグ
    Private _isClampingSplitter As Boolean

    '// 出力フォルダパス
    Private _outputFolder As String = String.Empty

    '// 最後に入力・読込を行ったサイトマップ URL
    Private _lastSitemapUrl As String = String.Empty

    '// 画像保存フォーマット選択インデックス
    Private _outputFormatIndex As Integer = 0

    '// ロード完了後の待機ミリ秒
    Private _waitAfterLoadMs As Integer = 1000

    '// 遅延読み込み対策のスクロール実施有無
    Private _enableLazyLoadScroll As Boolean = True

    '// 色判断の閾値
    Private _colorTolerance As Integer = 8

#End Region

#Region "Windows Form のデザイナーで必要です"
    Private components As System.ComponentModel.IContainer
#End Region

#Region "デザイナー参照用プロパティ"
    '// ツールチップ用

    '// リボン関連

    '// リボンアイテム

    '// プレビュー用リボンアイテム

    '// ===== URL 入力テキストボックス用リボンアイテム =====

    '// ポップアップメニュー

    '// スプリッターコンテナ

    '// 左ペイン

    '// 右ペイン上段：一覧

    '// タブ

    '// グリッド
    Friend WithEvents colDiffRatePercent As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiffJudgment As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDeviceName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUrl As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDimensionsText As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiffPixelText As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFileName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colErrorMessage As DevExpress.XtraGrid.Columns.GridColumn

    '// プレビュー
    Friend WithEvents pnlPreviewHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblPreviewSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents tabPreview As DevExpress.XtraTab.XtraTabControl

    '// トリプルプレビュータブ
    Friend WithEvents tpPreviewTriple As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tblTriplePreview As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblBeforeTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblAfterTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDiffTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents picBefore As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents picAfter As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents picDiff As DevExpress.XtraEditors.PictureEdit

    '// 単独大型プレビュータブ：差異画像
    Friend WithEvents tpPreviewLargeDiff As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents picLargeDiff As DevExpress.XtraEditors.PictureEdit

    '// 単独大型プレビュータブ：撮影後
    Friend WithEvents tpPreviewLargeAfter As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents picLargeAfter As DevExpress.XtraEditors.PictureEdit

    '// 単独大型プレビュータブ：撮影前
    Friend WithEvents tpPreviewLargeBefore As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents picLargeBefore As DevExpress.XtraEditors.PictureEdit

    '// ダイアログ
    Friend WithEvents folderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents saveImageDialog As System.Windows.Forms.SaveFileDialog
#End Region

#Region "ステータスバー色定数"

    '// エラー（赤系）背景色
    Private Shared ReadOnly ColorErrorBg As Color = Color.FromArgb(254, 242, 242)
    ''' <summary>
    ''' This error foreground is a dark red meant to be drawn over the light ErrorBg background; the
    ''' warning and OK pairs below follow the same background and foreground pattern.
    ''' </summary>
    Private Shared ReadOnly ColorErrorFg As Color = Color.FromArgb(185, 28, 28)

    '// 警告（オレンジ系）背景色
    Private Shared ReadOnly ColorWarnBg As Color = Color.FromArgb(255, 251, 235)
    Private Shared ReadOnly ColorWarnFg As Color = Color.FromArgb(180, 83, 9)

    '// 正常（緑系）背景色
    Private Shared ReadOnly ColorOkBg As Color = Color.FromArgb(240, 253, 250)
    Private Shared ReadOnly ColorOkFg As Color = Color.FromArgb(15, 118, 110)

#End Region

#Region "コンストラクタ"

    '// フォームを初期化し、フォーム上の各コンポーネントを準備します。
    Public Sub New()
        InitializeComponent()

        '// DevExpress Ribbon フォームではアプリケーションアイコンの自動設定時に Icon setter が
        '// 例外を投げることがあるため、自前で設定する（AppIconHelper 経由でリソース利用）
        AppIconHelper.ApplyAppIcon(Me)

        ' The grid binds to the `BindingList` itself, so adding, removing or resetting items in
        ' `_tasks` shows up in the grid without binding it again.
        gridResults.DataSource = _tasks

        '// URL 入力テキストボックスにリボンの共通コンテキストメニューを割り当てる
        ribbonMain.SetPopupContextMenu(txtUrls, popupUrlMenu)

        '// リボンのハイライト状態（ホバー）を監視し、クレジットリンクへの適用を行う
        AddHandler DirectCast(ribbonMain.Manager, DevExpress.XtraBars.BarManager).HighlightedLinkChanged,
                AddressOf OnRibbonHighlightedLinkChanged

        InitializeSvgIcons()
        InitializeTooltips()

        '// ユーザー設定ファイルをロードする
        LoadAndApplyUserSettings()

        '// 初期位置がロードされている場合は、フォーム中央から自動移動されることを防ぐ
        If _loadedSettings IsNot Nothing AndAlso _loadedSettings.HasWindowBounds Then
            ' Manual placement stops the form from being positioned automatically at startup, so
            ' the saved bounds applied in the Load handler take effect as they are; when no bounds
            ' are saved, the existing `StartPosition` is kept.
            Me.StartPosition = FormStartPosition.Manual
        End If

        '// DPI に応じたレイアウト調整
        ApplyDpiLayoutAdjustments()
        ' These refresh calls run after settings are loaded and the DPI layout is adjusted, so the
        ' URL count, KPI and tabs, zoom mode, empty previews and enabled commands all start from
        ' the loaded state.
        UpdateUrlCountLabel()
        UpdateKpiAndTabs()
        ApplyPreviewZoomMode()
        ClearPreviewPanels()
        UpdateCommandStates()
    End Sub

#End Region

#Region "フォームイベント"

    '// クレジットリンクのカーソル形状を、ホバー状態に合わせて切り替える
    Private Sub OnRibbonHighlightedLinkChanged(sender As Object, e As DevExpress.XtraBars.HighlightedLinkChangedEventArgs)
        ' This is True only when some link is highlighted and that link belongs to the credit
        ' item; a highlight that moves off every link passes Nothing and gives False.
        Dim isDalrilinLinkHighlighted As Boolean = (e.Link IsNot Nothing) AndAlso (e.Link.Item Is bbiDalrilinCredit)
        ' The cursor is set on the whole status bar, so it is assigned on every highlight change,
        ' which puts it back to Default once the credit link is no longer highlighted.
        ribbonStatusBar.Cursor = If(isDalrilinLinkHighlighted, System.Windows.Forms.Cursors.Hand, System.Windows.Forms.Cursors.Default)
    End Sub

    '// フォームがロードされたときに発生します。
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        '// ロード時にウィンドウの位置・サイズを復元及び、最新の左右スプリッター位置を適用する
        ApplySavedWindowBounds()
        ' This runs between restoring the bounds and placing the splitters, so the splitter
        ' positions are applied to a layout that has already been adjusted for the restored
        ' window.
        ApplyDpiLayoutAdjustments()
        ApplySavedSplitterPositions()

        ' The flag is set last, after the bounds and splitters are in place, and records that
        ' applying the settings at load time has finished.
        _isSettingsApplied = True
    End Sub

    '// フォームが表示されたときに発生します。
    Private Sub MainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        '// ShownイベントでもDPI調整を行い、モニター間移動時のレイアウトを補正する
        ApplyDpiLayoutAdjustments()

        '// 初期表示後に通常時ウィンドウサイズを記録
        CaptureNormalBoundsIfVisible()

        '// ステータスバーの初期テキストを設定
        Dim runtimeVersion As String = String.Empty
        ' `runtimeVersion` is filled by reference, but only the Boolean result chooses the message
        ' here; the network is checked only when the runtime is present, so the missing-runtime
        ' warning wins over the offline note.
        If CaptureService.IsWebView2RuntimeAvailable(runtimeVersion) Then
            If ErrorMessageHelper.IsNetworkAvailable() Then
                SetStatusText("準備完了")
            Else
                SetStatusText("準備完了（現在オフライン状態です）")
            End If
        Else
            SetStatusText("注意：撮影に必要な Microsoft Edge WebView2 ランタイムが未導入です。")
        End If
    End Sub

    '// フォームの移動・サイズ変更時に発生します。
    Private Sub MainForm_MoveOrResize(sender As Object, e As EventArgs) Handles Me.Move, Me.Resize
        ' Both Move and Resize call the same helper that Shown calls, so the normal-state bounds
        ' are checked again after every move, resize, maximize or restore.
        CaptureNormalBoundsIfVisible()
    End Sub

    '// DPI が変更されたときに発生します。
    Private Sub MainForm_DpiChanged(sender As Object, e As EventArgs) Handles Me.DpiChanged
        ' When the DPI changes, for example when the window is moved to another monitor, the same
        ' layout adjustment used by the constructor, Load and Shown is run again.
        ApplyDpiLayoutAdjustments()
    End Sub

    '// フォームが閉じられるときに発生します。
    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' When the form is idle, closing goes straight to saving settings and releasing resources;
        ' the confirmation dialog appears only while `_isBusy` is set.
        If _isBusy Then
            Dim result As DialogResult = XtraMessageBox.Show(
                Me,
                "現在処理を実行中です。キャンセルしてアプリケーションを終了しますか？",
                "終了確認",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question)

            If result <> DialogResult.Yes Then
                ' Setting `e.Cancel` keeps the form open and returns before cancellation, saving
                ' or disposal, so the running work, the token source and the service are left
                ' untouched.
                e.Cancel = True
                Return
            End If

            '// 処理中の場合はキャンセルを発行
            If _cts IsNot Nothing AndAlso Not _cts.IsCancellationRequested Then
                ' Cancellation is requested only if the source exists and has not already been
                ' cancelled; the source is then disposed further down in this same handler.
                _cts.Cancel()
            End If
        End If

        '// ユーザー設定の保存（ウィンドウ絶対座標、設定値等の永続保存をトリガー）
        SaveCurrentUserSettings()

        '// リソース解放
        DisposePreviewImages()
        ' The service and the token source are each disposed and then set to Nothing, so any later
        ' pass through this code finds Nothing and skips them.
        If _captureService IsNot Nothing Then
            _captureService.Dispose()
            _captureService = Nothing
        End If
        If _cts IsNot Nothing Then
            _cts.Dispose()
            _cts = Nothing
        End If
    End Sub

#End Region

End Class
