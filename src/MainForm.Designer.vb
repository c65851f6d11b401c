Partial Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim imageOptions6 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.toolTipControllerMain = New DevExpress.Utils.ToolTipController(Me.components)
        Me.ribbonMain = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.rpHome = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgCapture = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgIo = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgPreview = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgSettings = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgHelp = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ribbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.repoProgressBar = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()
        Me.bbiStart = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCompareOnly = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCancel = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiLoadSitemap = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiGenerateGallery = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenOutput = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiToggleZoom = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenCurrent = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenDiff = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiHelpOpenManual = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiHelpCheckLatest = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiHelpOpenDalrilin = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiHelpAbout = New DevExpress.XtraBars.BarButtonItem()
        Me.beiProgress = New DevExpress.XtraBars.BarEditItem()
        Me.bsiStatus = New DevExpress.XtraBars.BarStaticItem()
        Me.bsiKpiTotal = New DevExpress.XtraBars.BarStaticItem()
        Me.bsiKpiDone = New DevExpress.XtraBars.BarStaticItem()
        Me.bsiKpiDiff = New DevExpress.XtraBars.BarStaticItem()
        Me.bsiKpiError = New DevExpress.XtraBars.BarStaticItem()
        Me.bbiDalrilinCredit = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiShowDiffDetail = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenAfter = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenDiffMenu = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenBefore = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenUrlInBrowser = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenFolder = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSaveImageAs = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCopyFilePath = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiRecaptureSelected = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiRemoveSelectedRow = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPrevOpenExternal = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPrevSaveAs = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPrevCopyImage = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPrevOpenFolder = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPrevToggleZoom = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPrevResetZoom = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPrevOpenUrl = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiUrlCut = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiUrlCopy = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiUrlPaste = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiUrlSelectAll = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiUrlNormalize = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiUrlClear = New DevExpress.XtraBars.BarButtonItem()
        Me.popupGridMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.popupPreviewMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.popupUrlMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.splitMain = New DevExpress.XtraEditors.SplitContainerControl()
        Me.tblLeftPane = New System.Windows.Forms.TableLayoutPanel()
        Me.grpUrlInput = New DevExpress.XtraEditors.GroupControl()
        Me.txtUrls = New DevExpress.XtraEditors.MemoEdit()
        Me.grpDevices = New DevExpress.XtraEditors.GroupControl()
        Me.tblDevices = New System.Windows.Forms.TableLayoutPanel()
        Me.chkPc = New DevExpress.XtraEditors.CheckEdit()
        Me.chkTablet = New DevExpress.XtraEditors.CheckEdit()
        Me.chkSmartphone = New DevExpress.XtraEditors.CheckEdit()
        Me.grpBaseline = New DevExpress.XtraEditors.GroupControl()
        Me.txtBaselineFolder = New DevExpress.XtraEditors.ButtonEdit()
        Me.splitRight = New DevExpress.XtraEditors.SplitContainerControl()
        Me.tabFilter = New DevExpress.XtraTab.XtraTabControl()
        Me.tpFilterAll = New DevExpress.XtraTab.XtraTabPage()
        Me.tpFilterDiff = New DevExpress.XtraTab.XtraTabPage()
        Me.tpFilterPc = New DevExpress.XtraTab.XtraTabPage()
        Me.tpFilterTablet = New DevExpress.XtraTab.XtraTabPage()
        Me.tpFilterSmartphone = New DevExpress.XtraTab.XtraTabPage()
        Me.tpFilterError = New DevExpress.XtraTab.XtraTabPage()
        Me.gridResults = New DevExpress.XtraGrid.GridControl()
        Me.gvResults = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colStatusText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDiffRatePercent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDiffJudgment = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDeviceName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUrl = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDimensionsText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDiffPixelText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFileName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colErrorMessage = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.pnlPreviewHeader = New DevExpress.XtraEditors.PanelControl()
        Me.lblPreviewSummary = New DevExpress.XtraEditors.LabelControl()
        Me.tabPreview = New DevExpress.XtraTab.XtraTabControl()
        Me.tpPreviewTriple = New DevExpress.XtraTab.XtraTabPage()
        Me.tblTriplePreview = New System.Windows.Forms.TableLayoutPanel()
        Me.lblBeforeTitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblAfterTitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblDiffTitle = New DevExpress.XtraEditors.LabelControl()
        Me.picBefore = New DevExpress.XtraEditors.PictureEdit()
        Me.picAfter = New DevExpress.XtraEditors.PictureEdit()
        Me.picDiff = New DevExpress.XtraEditors.PictureEdit()
        Me.tpPreviewLargeDiff = New DevExpress.XtraTab.XtraTabPage()
        Me.picLargeDiff = New DevExpress.XtraEditors.PictureEdit()
        Me.tpPreviewLargeAfter = New DevExpress.XtraTab.XtraTabPage()
        Me.picLargeAfter = New DevExpress.XtraEditors.PictureEdit()
        Me.tpPreviewLargeBefore = New DevExpress.XtraTab.XtraTabPage()
        Me.picLargeBefore = New DevExpress.XtraEditors.PictureEdit()
        Me.folderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.saveImageDialog = New System.Windows.Forms.SaveFileDialog()
        CType(Me.ribbonMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repoProgressBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupGridMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupPreviewMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popupUrlMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.SuspendLayout()
        Me.tblLeftPane.SuspendLayout()
        CType(Me.grpUrlInput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpUrlInput.SuspendLayout()
        CType(Me.txtUrls.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpDevices, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDevices.SuspendLayout()
        Me.tblDevices.SuspendLayout()
        CType(Me.chkPc.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkTablet.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSmartphone.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpBaseline, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpBaseline.SuspendLayout()
        CType(Me.txtBaselineFolder.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitRight.SuspendLayout()
        CType(Me.tabFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabFilter.SuspendLayout()
        CType(Me.gridResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlPreviewHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPreviewHeader.SuspendLayout()
        CType(Me.tabPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPreview.SuspendLayout()
        Me.tpPreviewTriple.SuspendLayout()
        Me.tblTriplePreview.SuspendLayout()
        CType(Me.picBefore.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picAfter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDiff.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpPreviewLargeDiff.SuspendLayout()
        CType(Me.picLargeDiff.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpPreviewLargeAfter.SuspendLayout()
        CType(Me.picLargeAfter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpPreviewLargeBefore.SuspendLayout()
        CType(Me.picLargeBefore.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'toolTipControllerMain
        '
        Me.toolTipControllerMain.AllowHtmlText = True
        Me.toolTipControllerMain.AutoPopDelay = 10000
        Me.toolTipControllerMain.InitialDelay = 350
        Me.toolTipControllerMain.ReshowDelay = 120
        Me.toolTipControllerMain.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip
        '
        'ribbonMain
        '
        Me.ribbonMain.AllowMinimizeRibbon = False
        Me.ribbonMain.ExpandCollapseItem.Id = 0
        Me.ribbonMain.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.ribbonMain.ExpandCollapseItem, Me.bbiStart, Me.bbiCompareOnly, Me.bbiCancel, Me.bbiLoadSitemap, Me.bbiGenerateGallery, Me.bbiOpenOutput, Me.bbiToggleZoom, Me.bbiOpenCurrent, Me.bbiOpenDiff, Me.bbiSettings, Me.bbiHelpOpenManual, Me.bbiHelpCheckLatest, Me.bbiHelpOpenDalrilin, Me.bbiHelpAbout, Me.beiProgress, Me.bsiStatus, Me.bsiKpiTotal, Me.bsiKpiDone, Me.bsiKpiDiff, Me.bsiKpiError, Me.bbiDalrilinCredit, Me.bbiShowDiffDetail, Me.bbiOpenAfter, Me.bbiOpenDiffMenu, Me.bbiOpenBefore, Me.bbiOpenUrlInBrowser, Me.bbiOpenFolder, Me.bbiSaveImageAs, Me.bbiCopyUrl, Me.bbiCopyFilePath, Me.bbiRecaptureSelected, Me.bbiRemoveSelectedRow, Me.bbiPrevOpenExternal, Me.bbiPrevSaveAs, Me.bbiPrevCopyImage, Me.bbiPrevOpenFolder, Me.bbiPrevToggleZoom, Me.bbiPrevResetZoom, Me.bbiPrevOpenUrl, Me.bbiUrlCut, Me.bbiUrlCopy, Me.bbiUrlPaste, Me.bbiUrlSelectAll, Me.bbiUrlNormalize, Me.bbiUrlClear})
        Me.ribbonMain.Location = New System.Drawing.Point(0, 0)
        Me.ribbonMain.MaxItemId = 52
        Me.ribbonMain.Name = "ribbonMain"
        Me.ribbonMain.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.rpHome})
        Me.ribbonMain.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.repoProgressBar})
        Me.ribbonMain.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonControlStyle.Office365
        Me.ribbonMain.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonMain.ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonMain.ShowExpandCollapseButton = DevExpress.Utils.DefaultBoolean.[False]
        Me.ribbonMain.ShowPageHeadersMode = DevExpress.XtraBars.Ribbon.ShowPageHeadersMode.ShowOnMultiplePages
        Me.ribbonMain.ShowToolbarCustomizeItem = False
        Me.ribbonMain.Size = New System.Drawing.Size(DefaultLogicalWidth, 128)
        Me.ribbonMain.StatusBar = Me.ribbonStatusBar
        Me.ribbonMain.ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
        Me.ribbonMain.ToolTipController = Me.toolTipControllerMain
        '
        'rpHome
        '
        Me.rpHome.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgCapture, Me.rpgIo, Me.rpgPreview, Me.rpgSettings, Me.rpgHelp})
        Me.rpHome.Name = "rpHome"
        Me.rpHome.Text = "ホーム"
        '
        'rpgCapture
        '
        Me.rpgCapture.AllowMinimize = False
        Me.rpgCapture.ItemLinks.Add(Me.bbiStart)
        Me.rpgCapture.ItemLinks.Add(Me.bbiCompareOnly)
        Me.rpgCapture.ItemLinks.Add(Me.bbiCancel)
        Me.rpgCapture.Name = "rpgCapture"
        Me.rpgCapture.ShowCaptionButton = False
        Me.rpgCapture.Text = "撮影・比較"
        '
        'rpgIo
        '
        Me.rpgIo.AllowMinimize = False
        Me.rpgIo.ItemLinks.Add(Me.bbiLoadSitemap)
        Me.rpgIo.ItemLinks.Add(Me.bbiGenerateGallery)
        Me.rpgIo.ItemLinks.Add(Me.bbiOpenOutput)
        Me.rpgIo.Name = "rpgIo"
        Me.rpgIo.ShowCaptionButton = False
        Me.rpgIo.Text = "読込・出力"
        '
        'rpgPreview
        '
        Me.rpgPreview.AllowMinimize = False
        Me.rpgPreview.ItemLinks.Add(Me.bbiToggleZoom)
        Me.rpgPreview.ItemLinks.Add(Me.bbiOpenCurrent)
        Me.rpgPreview.ItemLinks.Add(Me.bbiOpenDiff)
        Me.rpgPreview.Name = "rpgPreview"
        Me.rpgPreview.ShowCaptionButton = False
        Me.rpgPreview.Text = "プレビュー"
        '
        'rpgSettings
        '
        Me.rpgSettings.AllowMinimize = False
        Me.rpgSettings.ItemLinks.Add(Me.bbiSettings)
        Me.rpgSettings.Name = "rpgSettings"
        Me.rpgSettings.ShowCaptionButton = False
        Me.rpgSettings.Text = "設定"
        '
        'rpgHelp
        '
        Me.rpgHelp.Alignment = DevExpress.XtraBars.Ribbon.RibbonPageGroupAlignment.Far
        Me.rpgHelp.AllowMinimize = False
        Me.rpgHelp.ItemLinks.Add(Me.bbiHelpOpenManual)
        Me.rpgHelp.ItemLinks.Add(Me.bbiHelpCheckLatest)
        Me.rpgHelp.ItemLinks.Add(Me.bbiHelpOpenDalrilin)
        Me.rpgHelp.ItemLinks.Add(Me.bbiHelpAbout)
        Me.rpgHelp.Name = "rpgHelp"
        Me.rpgHelp.ShowCaptionButton = False
        Me.rpgHelp.Text = "ヘルプ"
        '
        'bbiStart
        '
        Me.bbiStart.Caption = "撮影＆比較開始"
        Me.bbiStart.Enabled = False
        Me.bbiStart.Id = 1
        Me.bbiStart.Name = "bbiStart"
        Me.bbiStart.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiCompareOnly
        '
        Me.bbiCompareOnly.Caption = "差分比較のみ"
        Me.bbiCompareOnly.Enabled = False
        Me.bbiCompareOnly.Id = 2
        Me.bbiCompareOnly.Name = "bbiCompareOnly"
        Me.bbiCompareOnly.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiCancel
        '
        Me.bbiCancel.Caption = "キャンセル"
        Me.bbiCancel.Enabled = False
        Me.bbiCancel.Id = 3
        Me.bbiCancel.Name = "bbiCancel"
        Me.bbiCancel.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiLoadSitemap
        '
        Me.bbiLoadSitemap.Caption = "サイトマップ" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "読込"
        Me.bbiLoadSitemap.Id = 4
        Me.bbiLoadSitemap.Name = "bbiLoadSitemap"
        Me.bbiLoadSitemap.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiGenerateGallery
        '
        Me.bbiGenerateGallery.Caption = "HTML" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ギャラリー"
        Me.bbiGenerateGallery.Enabled = False
        Me.bbiGenerateGallery.Id = 5
        Me.bbiGenerateGallery.Name = "bbiGenerateGallery"
        Me.bbiGenerateGallery.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiOpenOutput
        '
        Me.bbiOpenOutput.Caption = "保存先を開く"
        Me.bbiOpenOutput.Enabled = False
        Me.bbiOpenOutput.Id = 6
        Me.bbiOpenOutput.Name = "bbiOpenOutput"
        Me.bbiOpenOutput.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiToggleZoom
        '
        Me.bbiToggleZoom.Caption = "全体フィット"
        Me.bbiToggleZoom.Enabled = False
        Me.bbiToggleZoom.Id = 7
        Me.bbiToggleZoom.Name = "bbiToggleZoom"
        Me.bbiToggleZoom.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiOpenCurrent
        '
        Me.bbiOpenCurrent.Caption = "更新後を開く"
        Me.bbiOpenCurrent.Enabled = False
        Me.bbiOpenCurrent.Id = 8
        Me.bbiOpenCurrent.Name = "bbiOpenCurrent"
        Me.bbiOpenCurrent.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiOpenDiff
        '
        Me.bbiOpenDiff.Caption = "差分画像を開く"
        Me.bbiOpenDiff.Enabled = False
        Me.bbiOpenDiff.Id = 9
        Me.bbiOpenDiff.Name = "bbiOpenDiff"
        Me.bbiOpenDiff.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiSettings
        '
        Me.bbiSettings.Caption = "詳細設定"
        Me.bbiSettings.Id = 10
        Me.bbiSettings.Name = "bbiSettings"
        Me.bbiSettings.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiHelpOpenManual
        '
        Me.bbiHelpOpenManual.Caption = "オンライン" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "マニュアル"
        Me.bbiHelpOpenManual.Id = 11
        Me.bbiHelpOpenManual.Name = "bbiHelpOpenManual"
        Me.bbiHelpOpenManual.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'bbiHelpCheckLatest
        '
        Me.bbiHelpCheckLatest.Caption = "最新版を確認"
        Me.bbiHelpCheckLatest.Id = 12
        Me.bbiHelpCheckLatest.Name = "bbiHelpCheckLatest"
        Me.bbiHelpCheckLatest.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiHelpOpenDalrilin
        '
        Me.bbiHelpOpenDalrilin.Caption = "DALRILIN2公式サイト"
        Me.bbiHelpOpenDalrilin.Id = 13
        Me.bbiHelpOpenDalrilin.Name = "bbiHelpOpenDalrilin"
        Me.bbiHelpOpenDalrilin.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiHelpAbout
        '
        Me.bbiHelpAbout.Caption = "バージョン情報"
        Me.bbiHelpAbout.Id = 14
        Me.bbiHelpAbout.Name = "bbiHelpAbout"
        Me.bbiHelpAbout.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'ribbonStatusBar
        '
        Me.ribbonStatusBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ribbonStatusBar.ItemLinks.Add(Me.beiProgress)
        Me.ribbonStatusBar.ItemLinks.Add(Me.bsiStatus)
        Me.ribbonStatusBar.ItemLinks.Add(Me.bsiKpiTotal, True)
        Me.ribbonStatusBar.ItemLinks.Add(Me.bsiKpiDone)
        Me.ribbonStatusBar.ItemLinks.Add(Me.bsiKpiDiff)
        Me.ribbonStatusBar.ItemLinks.Add(Me.bsiKpiError)
        Me.ribbonStatusBar.ItemLinks.Add(Me.bbiDalrilinCredit, True)
        Me.ribbonStatusBar.Location = New System.Drawing.Point(0, 754)
        Me.ribbonStatusBar.Name = "ribbonStatusBar"
        Me.ribbonStatusBar.Ribbon = Me.ribbonMain
        Me.ribbonStatusBar.Size = New System.Drawing.Size(DefaultLogicalWidth, 26)
        '
        'repoProgressBar
        '
        Me.repoProgressBar.Maximum = 100
        Me.repoProgressBar.Minimum = 0
        Me.repoProgressBar.Name = "repoProgressBar"
        Me.repoProgressBar.PercentView = True
        Me.repoProgressBar.ShowTitle = True
        '
        'beiProgress
        '
        Me.beiProgress.CanOpenEdit = False
        Me.beiProgress.Edit = Me.repoProgressBar
        Me.beiProgress.EditValue = 0
        Me.beiProgress.EditWidth = 110
        Me.beiProgress.Id = 15
        Me.beiProgress.Name = "beiProgress"
        '
        'bsiStatus
        '
        Me.bsiStatus.AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring
        Me.bsiStatus.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiStatus.Caption = "準備完了"
        Me.bsiStatus.Id = 16
        Me.bsiStatus.Name = "bsiStatus"
        Me.bsiStatus.Width = 40
        '
        'bsiKpiTotal
        '
        Me.bsiKpiTotal.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiKpiTotal.Caption = "対象: 0件"
        Me.bsiKpiTotal.Id = 17
        Me.bsiKpiTotal.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.bsiKpiTotal.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(85, Byte), Integer))
        Me.bsiKpiTotal.ItemAppearance.Normal.Options.UseFont = True
        Me.bsiKpiTotal.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bsiKpiTotal.Name = "bsiKpiTotal"
        '
        'bsiKpiDone
        '
        Me.bsiKpiDone.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiKpiDone.Caption = "完了: 0件"
        Me.bsiKpiDone.Id = 18
        Me.bsiKpiDone.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.bsiKpiDone.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(15, Byte), Integer), CType(CType(118, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.bsiKpiDone.ItemAppearance.Normal.Options.UseFont = True
        Me.bsiKpiDone.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bsiKpiDone.Name = "bsiKpiDone"
        '
        'bsiKpiDiff
        '
        Me.bsiKpiDiff.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiKpiDiff.Caption = "差分あり: 0件"
        Me.bsiKpiDiff.Id = 19
        Me.bsiKpiDiff.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.bsiKpiDiff.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(83, Byte), Integer), CType(CType(9, Byte), Integer))
        Me.bsiKpiDiff.ItemAppearance.Normal.Options.UseFont = True
        Me.bsiKpiDiff.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bsiKpiDiff.Name = "bsiKpiDiff"
        '
        'bsiKpiError
        '
        Me.bsiKpiError.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.bsiKpiError.Caption = "エラー: 0件"
        Me.bsiKpiError.Id = 20
        Me.bsiKpiError.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.bsiKpiError.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(185, Byte), Integer), CType(CType(28, Byte), Integer), CType(CType(28, Byte), Integer))
        Me.bsiKpiError.ItemAppearance.Normal.Options.UseFont = True
        Me.bsiKpiError.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bsiKpiError.Name = "bsiKpiError"
        '
        'bbiDalrilinCredit
        '
        Me.bbiDalrilinCredit.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.bbiDalrilinCredit.Caption = "提供：HP作成ソフト DALRILIN2（https://hp-software.example/）"
        Me.bbiDalrilinCredit.Hint = "クリックしてSIRIUS2公式サイトを開く"
        Me.bbiDalrilinCredit.Id = 21
        Me.bbiDalrilinCredit.ItemAppearance.Hovered.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Underline)
        Me.bbiDalrilinCredit.ItemAppearance.Hovered.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.bbiDalrilinCredit.ItemAppearance.Hovered.Options.UseFont = True
        Me.bbiDalrilinCredit.ItemAppearance.Hovered.Options.UseForeColor = True
        Me.bbiDalrilinCredit.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Underline)
        Me.bbiDalrilinCredit.ItemAppearance.Normal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(175, Byte), Integer))
        Me.bbiDalrilinCredit.ItemAppearance.Normal.Options.UseFont = True
        Me.bbiDalrilinCredit.ItemAppearance.Normal.Options.UseForeColor = True
        Me.bbiDalrilinCredit.ItemAppearance.Pressed.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!, System.Drawing.FontStyle.Underline)
        Me.bbiDalrilinCredit.ItemAppearance.Pressed.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.bbiDalrilinCredit.ItemAppearance.Pressed.Options.UseFont = True
        Me.bbiDalrilinCredit.ItemAppearance.Pressed.Options.UseForeColor = True
        Me.bbiDalrilinCredit.Name = "bbiDalrilinCredit"
        Me.bbiDalrilinCredit.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel1
        Me.splitMain.Location = New System.Drawing.Point(0, 128)
        Me.splitMain.Name = "splitMain"
        Me.splitMain.Panel1.Controls.Add(Me.tblLeftPane)
        Me.splitMain.Panel1.MaximumSize = New System.Drawing.Size(LeftPaneMaxLogicalWidth, 0)
        Me.splitMain.Panel1.MinSize = LeftPaneMinLogicalWidth
        Me.splitMain.Panel1.Text = "設定パネル"
        Me.splitMain.Panel2.Controls.Add(Me.splitRight)
        Me.splitMain.Panel2.MinSize = 540
        Me.splitMain.Panel2.Text = "結果・プレビュー"
        Me.splitMain.Size = New System.Drawing.Size(DefaultLogicalWidth, 626)
        Me.splitMain.SplitterPosition = LeftPaneDefaultLogicalWidth
        Me.splitMain.TabIndex = 0
        '
        'tblLeftPane
        '
        Me.tblLeftPane.BackColor = System.Drawing.Color.Transparent
        Me.tblLeftPane.ColumnCount = 1
        Me.tblLeftPane.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblLeftPane.Controls.Add(Me.grpUrlInput, 0, 0)
        Me.tblLeftPane.Controls.Add(Me.grpDevices, 0, 1)
        Me.tblLeftPane.Controls.Add(Me.grpBaseline, 0, 2)
        Me.tblLeftPane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblLeftPane.Margin = New System.Windows.Forms.Padding(0)
        Me.tblLeftPane.Name = "tblLeftPane"
        Me.tblLeftPane.Padding = New System.Windows.Forms.Padding(8, 8, 6, 8)
        Me.tblLeftPane.RowCount = 3
        Me.tblLeftPane.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblLeftPane.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblLeftPane.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'grpUrlInput
        '
        Me.grpUrlInput.AppearanceCaption.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpUrlInput.AppearanceCaption.Options.UseFont = True
        Me.grpUrlInput.Controls.Add(Me.txtUrls)
        Me.grpUrlInput.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("クリア", True, imageOptions6, DevExpress.XtraBars.Docking2010.ButtonStyle.PushButton, "対象URL一覧をクリア", -1, False, Nothing, True, False, True, Nothing, -1)})
        Me.grpUrlInput.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.grpUrlInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpUrlInput.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.grpUrlInput.Name = "grpUrlInput"
        Me.grpUrlInput.Padding = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.grpUrlInput.TabIndex = 0
        Me.grpUrlInput.Text = "1. 対象URL一覧（0件）"
        Me.grpUrlInput.ToolTipController = Me.toolTipControllerMain
        '
        'txtUrls
        '
        Me.txtUrls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtUrls.Margin = New System.Windows.Forms.Padding(0)
        Me.txtUrls.Name = "txtUrls"
        Me.txtUrls.Properties.NullValuePrompt = "1行に1つURLを入力" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "https://example.com/" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "https://example.com/about/"
        Me.txtUrls.Properties.NullValuePromptShowForEmptyValue = True
        Me.txtUrls.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtUrls.Properties.WordWrap = False
        Me.txtUrls.TabIndex = 0
        Me.txtUrls.ToolTipController = Me.toolTipControllerMain
        '
        'grpDevices
        '
        Me.grpDevices.AppearanceCaption.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpDevices.AppearanceCaption.Options.UseFont = True
        Me.grpDevices.AutoSize = True
        Me.grpDevices.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpDevices.Controls.Add(Me.tblDevices)
        Me.grpDevices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDevices.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.grpDevices.Name = "grpDevices"
        Me.grpDevices.Padding = New System.Windows.Forms.Padding(8, 4, 8, 6)
        Me.grpDevices.TabIndex = 1
        Me.grpDevices.Text = "2. 撮影画面幅"
        '
        'tblDevices
        '
        Me.tblDevices.AutoSize = True
        Me.tblDevices.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblDevices.BackColor = System.Drawing.Color.Transparent
        Me.tblDevices.ColumnCount = 1
        Me.tblDevices.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblDevices.Controls.Add(Me.chkPc, 0, 0)
        Me.tblDevices.Controls.Add(Me.chkTablet, 0, 1)
        Me.tblDevices.Controls.Add(Me.chkSmartphone, 0, 2)
        Me.tblDevices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblDevices.Margin = New System.Windows.Forms.Padding(0)
        Me.tblDevices.Name = "tblDevices"
        Me.tblDevices.RowCount = 3
        Me.tblDevices.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblDevices.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblDevices.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'chkPc
        '
        Me.chkPc.EditValue = True
        Me.chkPc.Margin = New System.Windows.Forms.Padding(0, 1, 0, 2)
        Me.chkPc.Name = "chkPc"
        Me.chkPc.Properties.AutoWidth = True
        Me.chkPc.Properties.Caption = "PC (1440px)"
        Me.chkPc.TabIndex = 0
        Me.chkPc.ToolTipController = Me.toolTipControllerMain
        '
        'chkTablet
        '
        Me.chkTablet.EditValue = True
        Me.chkTablet.Margin = New System.Windows.Forms.Padding(0, 1, 0, 2)
        Me.chkTablet.Name = "chkTablet"
        Me.chkTablet.Properties.AutoWidth = True
        Me.chkTablet.Properties.Caption = "タブレット (768px)"
        Me.chkTablet.TabIndex = 1
        Me.chkTablet.ToolTipController = Me.toolTipControllerMain
        '
        'chkSmartphone
        '
        Me.chkSmartphone.EditValue = True
        Me.chkSmartphone.Margin = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.chkSmartphone.Name = "chkSmartphone"
        Me.chkSmartphone.Properties.AutoWidth = True
        Me.chkSmartphone.Properties.Caption = "スマホ (390px)"
        Me.chkSmartphone.TabIndex = 2
        Me.chkSmartphone.ToolTipController = Me.toolTipControllerMain
        '
        'grpBaseline
        '
        Me.grpBaseline.AppearanceCaption.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.grpBaseline.AppearanceCaption.Options.UseFont = True
        Me.grpBaseline.AutoSize = True
        Me.grpBaseline.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpBaseline.Controls.Add(Me.txtBaselineFolder)
        Me.grpBaseline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpBaseline.Margin = New System.Windows.Forms.Padding(0)
        Me.grpBaseline.Name = "grpBaseline"
        Me.grpBaseline.Padding = New System.Windows.Forms.Padding(8, 6, 8, 8)
        Me.grpBaseline.TabIndex = 2
        Me.grpBaseline.Text = "3. 基準フォルダ（比較時のみ）"
        '
        'txtBaselineFolder
        '
        Me.txtBaselineFolder.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtBaselineFolder.Margin = New System.Windows.Forms.Padding(0)
        Me.txtBaselineFolder.Name = "txtBaselineFolder"
        Me.txtBaselineFolder.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.txtBaselineFolder.Properties.NullValuePrompt = "未指定（撮影のみ）"
        Me.txtBaselineFolder.Properties.NullValuePromptShowForEmptyValue = True
        Me.txtBaselineFolder.TabIndex = 0
        Me.txtBaselineFolder.ToolTipController = Me.toolTipControllerMain
        '
        'splitRight
        '
        Me.splitRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitRight.Horizontal = False
        Me.splitRight.Location = New System.Drawing.Point(0, 0)
        Me.splitRight.Name = "splitRight"
        '
        'splitRight.Panel1
        '
        Me.splitRight.Panel1.Controls.Add(Me.gridResults)
        Me.splitRight.Panel1.Controls.Add(Me.tabFilter)
        Me.splitRight.Panel1.MinSize = 160
        Me.splitRight.Panel1.Text = "結果一覧"
        '
        'splitRight.Panel2
        '
        Me.splitRight.Panel2.Controls.Add(Me.tabPreview)
        Me.splitRight.Panel2.Controls.Add(Me.pnlPreviewHeader)
        Me.splitRight.Panel2.MinSize = 220
        Me.splitRight.Panel2.Text = "プレビュー"
        Me.splitRight.Size = New System.Drawing.Size(770, 626)
        Me.splitRight.SplitterPosition = LeftPaneMaxLogicalWidth
        Me.splitRight.TabIndex = 0
        '
        'tabFilter
        '
        Me.tabFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabFilter.Location = New System.Drawing.Point(0, 0)
        Me.tabFilter.Name = "tabFilter"
        Me.tabFilter.SelectedTabPage = Me.tpFilterAll
        Me.tabFilter.Size = New System.Drawing.Size(770, 30)
        Me.tabFilter.TabIndex = 0
        Me.tabFilter.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tpFilterAll, Me.tpFilterDiff, Me.tpFilterPc, Me.tpFilterTablet, Me.tpFilterSmartphone, Me.tpFilterError})
        '
        'tpFilterAll
        '
        Me.tpFilterAll.Name = "tpFilterAll"
        Me.tpFilterAll.Text = "すべて (0)"
        '
        'tpFilterDiff
        '
        Me.tpFilterDiff.Name = "tpFilterDiff"
        Me.tpFilterDiff.Text = "差分あり (0)"
        '
        'tpFilterPc
        '
        Me.tpFilterPc.Name = "tpFilterPc"
        Me.tpFilterPc.Text = "PC (0)"
        '
        'tpFilterTablet
        '
        Me.tpFilterTablet.Name = "tpFilterTablet"
        Me.tpFilterTablet.Text = "タブレット (0)"
        '
        'tpFilterSmartphone
        '
        Me.tpFilterSmartphone.Name = "tpFilterSmartphone"
        Me.tpFilterSmartphone.Text = "スマホ (0)"
        '
        'tpFilterError
        '
        Me.tpFilterError.Name = "tpFilterError"
        Me.tpFilterError.Text = "エラー (0)"
        '
        'gridResults
        '
        Me.gridResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridResults.Location = New System.Drawing.Point(0, 30)
        Me.gridResults.MainView = Me.gvResults
        Me.gridResults.MenuManager = Me.ribbonMain
        Me.gridResults.Name = "gridResults"
        Me.gridResults.Size = New System.Drawing.Size(770, LeftPaneMinLogicalWidth)
        Me.gridResults.TabIndex = 1
        Me.gridResults.ToolTipController = Me.toolTipControllerMain
        Me.gridResults.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvResults})
        '
        'gvResults
        '
        Me.gvResults.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colStatusText, Me.colDiffRatePercent, Me.colDiffJudgment, Me.colDeviceName, Me.colUrl, Me.colDimensionsText, Me.colDiffPixelText, Me.colFileName, Me.colErrorMessage})
        Me.gvResults.GridControl = Me.gridResults
        Me.gvResults.Name = "gvResults"
        Me.gvResults.OptionsBehavior.Editable = False
        Me.gvResults.OptionsBehavior.ReadOnly = True
        Me.gvResults.OptionsCustomization.AllowGroup = False
        Me.gvResults.OptionsFind.AlwaysVisible = True
        Me.gvResults.OptionsFind.FindMode = DevExpress.XtraEditors.FindMode.Always
        Me.gvResults.OptionsFind.FindNullPrompt = "URL・ファイル名・判定で絞り込み..."
        Me.gvResults.OptionsFind.ShowClearButton = False
        Me.gvResults.OptionsFind.ShowCloseButton = False
        Me.gvResults.OptionsFind.ShowFindButton = False
        Me.gvResults.OptionsFind.ShowSearchNavButtons = False
        Me.gvResults.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvResults.OptionsView.ColumnAutoWidth = False
        Me.gvResults.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.[True]
        Me.gvResults.OptionsView.EnableAppearanceEvenRow = True
        Me.gvResults.OptionsView.ShowGroupPanel = False
        Me.gvResults.RowHeight = -1
        Me.gvResults.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.colDiffRatePercent, DevExpress.Data.ColumnSortOrder.Descending)})
        '
        'colStatusText
        '
        Me.colStatusText.Caption = "状態"
        Me.colStatusText.FieldName = "StatusText"
        Me.colStatusText.Name = "colStatusText"
        Me.colStatusText.Visible = True
        Me.colStatusText.VisibleIndex = 0
        Me.colStatusText.Width = 64
        '
        'colDiffRatePercent
        '
        Me.colDiffRatePercent.AppearanceCell.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.colDiffRatePercent.AppearanceCell.Options.UseFont = True
        Me.colDiffRatePercent.AppearanceCell.Options.UseTextOptions = True
        Me.colDiffRatePercent.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.colDiffRatePercent.Caption = "差分率 (%)"
        Me.colDiffRatePercent.FieldName = "DiffRatePercent"
        Me.colDiffRatePercent.Name = "colDiffRatePercent"
        Me.colDiffRatePercent.Visible = True
        Me.colDiffRatePercent.VisibleIndex = 1
        Me.colDiffRatePercent.Width = 124
        '
        'colDiffJudgment
        '
        Me.colDiffJudgment.Caption = "差分判定"
        Me.colDiffJudgment.FieldName = "DiffJudgment"
        Me.colDiffJudgment.Name = "colDiffJudgment"
        Me.colDiffJudgment.Visible = True
        Me.colDiffJudgment.VisibleIndex = 2
        Me.colDiffJudgment.Width = 104
        '
        'colDeviceName
        '
        Me.colDeviceName.Caption = "画面幅"
        Me.colDeviceName.FieldName = "DeviceName"
        Me.colDeviceName.Name = "colDeviceName"
        Me.colDeviceName.Visible = True
        Me.colDeviceName.VisibleIndex = 3
        Me.colDeviceName.Width = 114
        '
        'colUrl
        '
        Me.colUrl.Caption = "対象URL"
        Me.colUrl.FieldName = "Url"
        Me.colUrl.Name = "colUrl"
        Me.colUrl.Visible = True
        Me.colUrl.VisibleIndex = 4
        Me.colUrl.Width = 214
        '
        'colDimensionsText
        '
        Me.colDimensionsText.Caption = "画像サイズ"
        Me.colDimensionsText.FieldName = "DimensionsText"
        Me.colDimensionsText.Name = "colDimensionsText"
        Me.colDimensionsText.Visible = True
        Me.colDimensionsText.VisibleIndex = 5
        Me.colDimensionsText.Width = 128
        '
        'colDiffPixelText
        '
        Me.colDiffPixelText.Caption = "差分ピクセル数"
        Me.colDiffPixelText.FieldName = "DiffPixelText"
        Me.colDiffPixelText.Name = "colDiffPixelText"
        Me.colDiffPixelText.Visible = True
        Me.colDiffPixelText.VisibleIndex = 6
        Me.colDiffPixelText.Width = 140
        '
        'colFileName
        '
        Me.colFileName.Caption = "保存ファイル名"
        Me.colFileName.FieldName = "FileName"
        Me.colFileName.Name = "colFileName"
        Me.colFileName.Visible = True
        Me.colFileName.VisibleIndex = 7
        Me.colFileName.Width = 185
        '
        'colErrorMessage
        '
        Me.colErrorMessage.Caption = "エラー・備考"
        Me.colErrorMessage.FieldName = "ErrorMessage"
        Me.colErrorMessage.Name = "colErrorMessage"
        Me.colErrorMessage.Visible = True
        Me.colErrorMessage.VisibleIndex = 8
        Me.colErrorMessage.Width = 220
        '
        'pnlPreviewHeader
        '
        Me.pnlPreviewHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlPreviewHeader.Controls.Add(Me.lblPreviewSummary)
        Me.pnlPreviewHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlPreviewHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlPreviewHeader.Name = "pnlPreviewHeader"
        Me.pnlPreviewHeader.Padding = New System.Windows.Forms.Padding(10, 4, 10, 4)
        Me.pnlPreviewHeader.Size = New System.Drawing.Size(770, 30)
        Me.pnlPreviewHeader.TabIndex = 0
        '
        'lblPreviewSummary
        '
        Me.lblPreviewSummary.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblPreviewSummary.Appearance.Options.UseFont = True
        Me.lblPreviewSummary.Appearance.Options.UseTextOptions = True
        Me.lblPreviewSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblPreviewSummary.AutoEllipsis = True
        Me.lblPreviewSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblPreviewSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPreviewSummary.Name = "lblPreviewSummary"
        Me.lblPreviewSummary.TabIndex = 0
        Me.lblPreviewSummary.Text = "プレビュー：一覧から行を選択すると、更新前 / 更新後 / 差分を表示します（ダブルクリック" &
    "で詳細表示）。"
        '
        'tabPreview
        '
        Me.tabPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabPreview.Location = New System.Drawing.Point(0, 30)
        Me.tabPreview.Name = "tabPreview"
        Me.tabPreview.SelectedTabPage = Me.tpPreviewTriple
        Me.tabPreview.Size = New System.Drawing.Size(770, 331)
        Me.tabPreview.TabIndex = 1
        Me.tabPreview.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tpPreviewTriple, Me.tpPreviewLargeDiff, Me.tpPreviewLargeAfter, Me.tpPreviewLargeBefore})
        '
        'tpPreviewTriple
        '
        Me.tpPreviewTriple.Controls.Add(Me.tblTriplePreview)
        Me.tpPreviewTriple.Name = "tpPreviewTriple"
        Me.tpPreviewTriple.Text = "3面並列（更新前 / 更新後 / 差分）"
        '
        'tblTriplePreview
        '
        Me.tblTriplePreview.BackColor = System.Drawing.Color.Transparent
        Me.tblTriplePreview.ColumnCount = 3
        Me.tblTriplePreview.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tblTriplePreview.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tblTriplePreview.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.tblTriplePreview.Controls.Add(Me.lblBeforeTitle, 0, 0)
        Me.tblTriplePreview.Controls.Add(Me.lblAfterTitle, 1, 0)
        Me.tblTriplePreview.Controls.Add(Me.lblDiffTitle, 2, 0)
        Me.tblTriplePreview.Controls.Add(Me.picBefore, 0, 1)
        Me.tblTriplePreview.Controls.Add(Me.picAfter, 1, 1)
        Me.tblTriplePreview.Controls.Add(Me.picDiff, 2, 1)
        Me.tblTriplePreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblTriplePreview.Location = New System.Drawing.Point(0, 0)
        Me.tblTriplePreview.Name = "tblTriplePreview"
        Me.tblTriplePreview.Padding = New System.Windows.Forms.Padding(4)
        Me.tblTriplePreview.RowCount = 2
        Me.tblTriplePreview.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTriplePreview.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblTriplePreview.Size = New System.Drawing.Size(764, 302)
        Me.tblTriplePreview.TabIndex = 0
        '
        'lblBeforeTitle
        '
        Me.lblBeforeTitle.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.8!, System.Drawing.FontStyle.Bold)
        Me.lblBeforeTitle.Appearance.Options.UseFont = True
        Me.lblBeforeTitle.Appearance.Options.UseTextOptions = True
        Me.lblBeforeTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblBeforeTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblBeforeTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblBeforeTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBeforeTitle.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblBeforeTitle.Name = "lblBeforeTitle"
        Me.lblBeforeTitle.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.lblBeforeTitle.Text = "更新前（基準画像）"
        '
        'lblAfterTitle
        '
        Me.lblAfterTitle.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.8!, System.Drawing.FontStyle.Bold)
        Me.lblAfterTitle.Appearance.Options.UseFont = True
        Me.lblAfterTitle.Appearance.Options.UseTextOptions = True
        Me.lblAfterTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblAfterTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAfterTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblAfterTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAfterTitle.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblAfterTitle.Name = "lblAfterTitle"
        Me.lblAfterTitle.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.lblAfterTitle.Text = "更新後（今回撮影）"
        '
        'lblDiffTitle
        '
        Me.lblDiffTitle.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.8!, System.Drawing.FontStyle.Bold)
        Me.lblDiffTitle.Appearance.Options.UseFont = True
        Me.lblDiffTitle.Appearance.Options.UseTextOptions = True
        Me.lblDiffTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblDiffTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblDiffTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblDiffTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDiffTitle.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblDiffTitle.Name = "lblDiffTitle"
        Me.lblDiffTitle.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.lblDiffTitle.Text = "差分ハイライト"
        '
        'picBefore
        '
        Me.picBefore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picBefore.Margin = New System.Windows.Forms.Padding(3)
        Me.picBefore.Name = "picBefore"
        Me.picBefore.Properties.AllowScrollViaMouseDrag = True
        Me.picBefore.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.[True]
        Me.picBefore.Properties.NullText = "基準画像なし"
        Me.picBefore.Properties.PictureAlignment = System.Drawing.ContentAlignment.TopCenter
        Me.picBefore.Properties.ReadOnly = True
        Me.picBefore.Properties.ShowMenu = False
        Me.picBefore.Properties.ShowScrollBars = True
        Me.picBefore.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.picBefore.TabIndex = 0
        '
        'picAfter
        '
        Me.picAfter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picAfter.Margin = New System.Windows.Forms.Padding(3)
        Me.picAfter.Name = "picAfter"
        Me.picAfter.Properties.AllowScrollViaMouseDrag = True
        Me.picAfter.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.[True]
        Me.picAfter.Properties.NullText = "撮影画像なし"
        Me.picAfter.Properties.PictureAlignment = System.Drawing.ContentAlignment.TopCenter
        Me.picAfter.Properties.ReadOnly = True
        Me.picAfter.Properties.ShowMenu = False
        Me.picAfter.Properties.ShowScrollBars = True
        Me.picAfter.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.picAfter.TabIndex = 1
        '
        'picDiff
        '
        Me.picDiff.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picDiff.Margin = New System.Windows.Forms.Padding(3)
        Me.picDiff.Name = "picDiff"
        Me.picDiff.Properties.AllowScrollViaMouseDrag = True
        Me.picDiff.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.[True]
        Me.picDiff.Properties.NullText = "差分なし / 未比較"
        Me.picDiff.Properties.PictureAlignment = System.Drawing.ContentAlignment.TopCenter
        Me.picDiff.Properties.ReadOnly = True
        Me.picDiff.Properties.ShowMenu = False
        Me.picDiff.Properties.ShowScrollBars = True
        Me.picDiff.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.picDiff.TabIndex = 2
        '
        'tpPreviewLargeDiff
        '
        Me.tpPreviewLargeDiff.Controls.Add(Me.picLargeDiff)
        Me.tpPreviewLargeDiff.Name = "tpPreviewLargeDiff"
        Me.tpPreviewLargeDiff.Text = "拡大：差分ハイライト"
        '
        'picLargeDiff
        '
        Me.picLargeDiff.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picLargeDiff.Name = "picLargeDiff"
        Me.picLargeDiff.Properties.AllowScrollViaMouseDrag = True
        Me.picLargeDiff.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.[True]
        Me.picLargeDiff.Properties.NullText = "差分画像はありません（ホイールで拡大・ドラッグでスクロール・右クリックでメニュー表示）"
        Me.picLargeDiff.Properties.PictureAlignment = System.Drawing.ContentAlignment.TopCenter
        Me.picLargeDiff.Properties.ReadOnly = True
        Me.picLargeDiff.Properties.ShowMenu = False
        Me.picLargeDiff.Properties.ShowScrollBars = True
        Me.picLargeDiff.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Clip
        Me.picLargeDiff.TabIndex = 0
        '
        'tpPreviewLargeAfter
        '
        Me.tpPreviewLargeAfter.Controls.Add(Me.picLargeAfter)
        Me.tpPreviewLargeAfter.Name = "tpPreviewLargeAfter"
        Me.tpPreviewLargeAfter.Text = "拡大：更新後"
        '
        'picLargeAfter
        '
        Me.picLargeAfter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picLargeAfter.Name = "picLargeAfter"
        Me.picLargeAfter.Properties.AllowScrollViaMouseDrag = True
        Me.picLargeAfter.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.[True]
        Me.picLargeAfter.Properties.NullText = "撮影画像はありません"
        Me.picLargeAfter.Properties.PictureAlignment = System.Drawing.ContentAlignment.TopCenter
        Me.picLargeAfter.Properties.ReadOnly = True
        Me.picLargeAfter.Properties.ShowMenu = False
        Me.picLargeAfter.Properties.ShowScrollBars = True
        Me.picLargeAfter.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Clip
        Me.picLargeAfter.TabIndex = 0
        '
        'tpPreviewLargeBefore
        '
        Me.tpPreviewLargeBefore.Controls.Add(Me.picLargeBefore)
        Me.tpPreviewLargeBefore.Name = "tpPreviewLargeBefore"
        Me.tpPreviewLargeBefore.Text = "拡大：更新前（基準）"
        '
        'picLargeBefore
        '
        Me.picLargeBefore.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picLargeBefore.Name = "picLargeBefore"
        Me.picLargeBefore.Properties.AllowScrollViaMouseDrag = True
        Me.picLargeBefore.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.[True]
        Me.picLargeBefore.Properties.NullText = "基準画像はありません"
        Me.picLargeBefore.Properties.PictureAlignment = System.Drawing.ContentAlignment.TopCenter
        Me.picLargeBefore.Properties.ReadOnly = True
        Me.picLargeBefore.Properties.ShowMenu = False
        Me.picLargeBefore.Properties.ShowScrollBars = True
        Me.picLargeBefore.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Clip
        Me.picLargeBefore.TabIndex = 0
        '
        'bbiShowDiffDetail
        '
        Me.bbiShowDiffDetail.Caption = "差分詳細・画像比較を表示..."
        Me.bbiShowDiffDetail.Id = 22
        Me.bbiShowDiffDetail.ItemAppearance.Normal.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.bbiShowDiffDetail.ItemAppearance.Normal.Options.UseFont = True
        Me.bbiShowDiffDetail.Name = "bbiShowDiffDetail"
        '
        'bbiOpenAfter
        '
        Me.bbiOpenAfter.Caption = "更新後画像を外部ビューアで開く"
        Me.bbiOpenAfter.Id = 23
        Me.bbiOpenAfter.Name = "bbiOpenAfter"
        '
        'bbiOpenDiffMenu
        '
        Me.bbiOpenDiffMenu.Caption = "差分ハイライト画像を外部ビューアで開く"
        Me.bbiOpenDiffMenu.Id = 24
        Me.bbiOpenDiffMenu.Name = "bbiOpenDiffMenu"
        '
        'bbiOpenBefore
        '
        Me.bbiOpenBefore.Caption = "更新前（基準）画像を外部ビューアで開く"
        Me.bbiOpenBefore.Id = 25
        Me.bbiOpenBefore.Name = "bbiOpenBefore"
        '
        'bbiOpenUrlInBrowser
        '
        Me.bbiOpenUrlInBrowser.Caption = "対象URLをブラウザで開く"
        Me.bbiOpenUrlInBrowser.Id = 26
        Me.bbiOpenUrlInBrowser.Name = "bbiOpenUrlInBrowser"
        '
        'bbiOpenFolder
        '
        Me.bbiOpenFolder.Caption = "保存先フォルダをエクスプローラーで開く"
        Me.bbiOpenFolder.Id = 27
        Me.bbiOpenFolder.Name = "bbiOpenFolder"
        '
        'bbiSaveImageAs
        '
        Me.bbiSaveImageAs.Caption = "差分画像（なければ撮影画像）を名前を付けて保存..."
        Me.bbiSaveImageAs.Id = 28
        Me.bbiSaveImageAs.Name = "bbiSaveImageAs"
        '
        'bbiCopyUrl
        '
        Me.bbiCopyUrl.Caption = "対象URLをクリップボードへコピー"
        Me.bbiCopyUrl.Id = 29
        Me.bbiCopyUrl.Name = "bbiCopyUrl"
        '
        'bbiCopyFilePath
        '
        Me.bbiCopyFilePath.Caption = "保存ファイルパスをクリップボードへコピー"
        Me.bbiCopyFilePath.Id = 30
        Me.bbiCopyFilePath.Name = "bbiCopyFilePath"
        '
        'bbiRecaptureSelected
        '
        Me.bbiRecaptureSelected.Caption = "選択行のみ再撮影・再比較"
        Me.bbiRecaptureSelected.Id = 31
        Me.bbiRecaptureSelected.Name = "bbiRecaptureSelected"
        '
        'bbiRemoveSelectedRow
        '
        Me.bbiRemoveSelectedRow.Caption = "選択行を結果一覧から削除"
        Me.bbiRemoveSelectedRow.Id = 32
        Me.bbiRemoveSelectedRow.Name = "bbiRemoveSelectedRow"
        '
        'popupGridMenu
        '
        Me.popupGridMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiShowDiffDetail), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenAfter, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenDiffMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenBefore), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenUrlInBrowser, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiOpenFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiSaveImageAs), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyUrl, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiCopyFilePath), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRecaptureSelected, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiRemoveSelectedRow)})
        Me.popupGridMenu.Name = "popupGridMenu"
        Me.popupGridMenu.Ribbon = Me.ribbonMain
        '
        'bbiPrevOpenExternal
        '
        Me.bbiPrevOpenExternal.Caption = "この画像を外部ビューアで開く"
        Me.bbiPrevOpenExternal.Id = 33
        Me.bbiPrevOpenExternal.Name = "bbiPrevOpenExternal"
        '
        'bbiPrevSaveAs
        '
        Me.bbiPrevSaveAs.Caption = "この画像を名前を付けて保存..."
        Me.bbiPrevSaveAs.Id = 34
        Me.bbiPrevSaveAs.Name = "bbiPrevSaveAs"
        '
        'bbiPrevCopyImage
        '
        Me.bbiPrevCopyImage.Caption = "この画像をクリップボードへコピー"
        Me.bbiPrevCopyImage.Id = 35
        Me.bbiPrevCopyImage.Name = "bbiPrevCopyImage"
        '
        'bbiPrevOpenFolder
        '
        Me.bbiPrevOpenFolder.Caption = "画像の保存フォルダをエクスプローラーで開く"
        Me.bbiPrevOpenFolder.Id = 36
        Me.bbiPrevOpenFolder.Name = "bbiPrevOpenFolder"
        '
        'bbiPrevToggleZoom
        '
        Me.bbiPrevToggleZoom.Caption = "表示切替：全体フィット / 等倍スクロール"
        Me.bbiPrevToggleZoom.Id = 37
        Me.bbiPrevToggleZoom.Name = "bbiPrevToggleZoom"
        '
        'bbiPrevResetZoom
        '
        Me.bbiPrevResetZoom.Caption = "ズームを100%にリセット"
        Me.bbiPrevResetZoom.Id = 38
        Me.bbiPrevResetZoom.Name = "bbiPrevResetZoom"
        '
        'bbiPrevOpenUrl
        '
        Me.bbiPrevOpenUrl.Caption = "対象URLをブラウザで開く"
        Me.bbiPrevOpenUrl.Id = 39
        Me.bbiPrevOpenUrl.Name = "bbiPrevOpenUrl"
        '
        'popupPreviewMenu
        '
        Me.popupPreviewMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPrevOpenExternal), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPrevSaveAs), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPrevCopyImage), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPrevOpenFolder), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPrevToggleZoom, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPrevResetZoom), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiPrevOpenUrl, True)})
        Me.popupPreviewMenu.Name = "popupPreviewMenu"
        Me.popupPreviewMenu.Ribbon = Me.ribbonMain
        '
        'bbiUrlCut
        '
        Me.bbiUrlCut.Caption = "切り取り"
        Me.bbiUrlCut.Id = 40
        Me.bbiUrlCut.Name = "bbiUrlCut"
        '
        'bbiUrlCopy
        '
        Me.bbiUrlCopy.Caption = "コピー"
        Me.bbiUrlCopy.Id = 41
        Me.bbiUrlCopy.Name = "bbiUrlCopy"
        '
        'bbiUrlPaste
        '
        Me.bbiUrlPaste.Caption = "貼り付け"
        Me.bbiUrlPaste.Id = 42
        Me.bbiUrlPaste.Name = "bbiUrlPaste"
        '
        'bbiUrlSelectAll
        '
        Me.bbiUrlSelectAll.Caption = "すべて選択"
        Me.bbiUrlSelectAll.Id = 43
        Me.bbiUrlSelectAll.Name = "bbiUrlSelectAll"
        '
        'bbiUrlNormalize
        '
        Me.bbiUrlNormalize.Caption = "URLを正規化・重複整理"
        Me.bbiUrlNormalize.Id = 44
        Me.bbiUrlNormalize.Name = "bbiUrlNormalize"
        '
        'bbiUrlClear
        '
        Me.bbiUrlClear.Caption = "対象URL一覧をクリア"
        Me.bbiUrlClear.Id = 45
        Me.bbiUrlClear.Name = "bbiUrlClear"
        '
        'popupUrlMenu
        '
        Me.popupUrlMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.bbiUrlCut), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiUrlCopy), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiUrlPaste), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiUrlSelectAll, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiUrlNormalize, True), New DevExpress.XtraBars.LinkPersistInfo(Me.bbiUrlClear)})
        Me.popupUrlMenu.Name = "popupUrlMenu"
        Me.popupUrlMenu.Ribbon = Me.ribbonMain
        '
        'saveImageDialog
        '
        Me.saveImageDialog.Filter = "PNG画像 (*.png)|*.png|JPEG画像 (*.jpg)|*.jpg|すべてのファイル (*.*)|*.*"
        Me.saveImageDialog.Title = "画像を名前を付けて保存"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(DefaultLogicalWidth, DefaultLogicalHeight)
        Me.Controls.Add(Me.splitMain)
        Me.Controls.Add(Me.ribbonStatusBar)
        Me.Controls.Add(Me.ribbonMain)
        Me.MinimumSize = New System.Drawing.Size(900, 660)
        Me.Name = "MainForm"
        Me.Ribbon = Me.ribbonMain
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.StatusBar = Me.ribbonStatusBar
        Me.Text = "全ページ縦長スクショ＆表示崩れチェッカー by DALRILIN2"
        CType(Me.ribbonMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repoProgressBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupGridMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupPreviewMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popupUrlMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        Me.tblLeftPane.ResumeLayout(False)
        Me.tblLeftPane.PerformLayout()
        CType(Me.grpUrlInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpUrlInput.ResumeLayout(False)
        Me.grpUrlInput.PerformLayout()
        CType(Me.txtUrls.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpDevices, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDevices.ResumeLayout(False)
        Me.grpDevices.PerformLayout()
        Me.tblDevices.ResumeLayout(False)
        Me.tblDevices.PerformLayout()
        CType(Me.chkPc.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkTablet.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSmartphone.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpBaseline, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpBaseline.ResumeLayout(False)
        Me.grpBaseline.PerformLayout()
        CType(Me.txtBaselineFolder.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.splitRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitRight.ResumeLayout(False)
        CType(Me.tabFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabFilter.ResumeLayout(False)
        CType(Me.gridResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlPreviewHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPreviewHeader.ResumeLayout(False)
        CType(Me.tabPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPreview.ResumeLayout(False)
        Me.tpPreviewTriple.ResumeLayout(False)
        Me.tblTriplePreview.ResumeLayout(False)
        Me.tblTriplePreview.PerformLayout()
        CType(Me.picBefore.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picAfter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDiff.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpPreviewLargeDiff.ResumeLayout(False)
        CType(Me.picLargeDiff.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpPreviewLargeAfter.ResumeLayout(False)
        CType(Me.picLargeAfter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpPreviewLargeBefore.ResumeLayout(False)
        CType(Me.picLargeBefore.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
