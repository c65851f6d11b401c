<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DiffDetailDialog
	Inherits DevExpress.XtraEditors.XtraForm

	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Windows フォーム デザイナーで必要です。
	Private components As System.ComponentModel.IContainer

	'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
	'Windows フォーム デザイナーを使用して変更できます。  
	'コード エディターを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
        pnlHeader = New DevExpress.XtraEditors.PanelControl()
        tblHeader = New TableLayoutPanel()
        lblTitleUrl = New DevExpress.XtraEditors.LabelControl()
        lblBadge = New DevExpress.XtraEditors.LabelControl()
        lblMetaLine = New DevExpress.XtraEditors.LabelControl()
        pnlDetails = New DevExpress.XtraEditors.PanelControl()
        tblMeta = New TableLayoutPanel()
        lblDiffPixelsCaption = New DevExpress.XtraEditors.LabelControl()
        lblDiffPixelsValue = New DevExpress.XtraEditors.LabelControl()
        lblSizeCaption = New DevExpress.XtraEditors.LabelControl()
        lblSizeValue = New DevExpress.XtraEditors.LabelControl()
        lblAfterPathCaption = New DevExpress.XtraEditors.LabelControl()
        lblAfterPathValue = New DevExpress.XtraEditors.LabelControl()
        lblBeforePathCaption = New DevExpress.XtraEditors.LabelControl()
        lblBeforePathValue = New DevExpress.XtraEditors.LabelControl()
        lblErrorCaption = New DevExpress.XtraEditors.LabelControl()
        lblErrorValue = New DevExpress.XtraEditors.LabelControl()
        tabPreview = New DevExpress.XtraTab.XtraTabControl()
        tpTriple = New DevExpress.XtraTab.XtraTabPage()
        tblTriple = New TableLayoutPanel()
        lblBeforeTitle = New DevExpress.XtraEditors.LabelControl()
        lblAfterTitle = New DevExpress.XtraEditors.LabelControl()
        lblDiffTitle = New DevExpress.XtraEditors.LabelControl()
        picBefore = New DevExpress.XtraEditors.PictureEdit()
        picAfter = New DevExpress.XtraEditors.PictureEdit()
        picDiff = New DevExpress.XtraEditors.PictureEdit()
        tpLargeDiff = New DevExpress.XtraTab.XtraTabPage()
        picLargeDiff = New DevExpress.XtraEditors.PictureEdit()
        tpLargeAfter = New DevExpress.XtraTab.XtraTabPage()
        picLargeAfter = New DevExpress.XtraEditors.PictureEdit()
        tpLargeBefore = New DevExpress.XtraTab.XtraTabPage()
        picLargeBefore = New DevExpress.XtraEditors.PictureEdit()
        pnlFooter = New DevExpress.XtraEditors.PanelControl()
        flpLeftActions = New FlowLayoutPanel()
        btnToggleZoom = New DevExpress.XtraEditors.SimpleButton()
        btnOpenDiff = New DevExpress.XtraEditors.SimpleButton()
        btnOpenAfter = New DevExpress.XtraEditors.SimpleButton()
        btnOpenBefore = New DevExpress.XtraEditors.SimpleButton()
        btnOpenFolder = New DevExpress.XtraEditors.SimpleButton()
        btnOpenUrl = New DevExpress.XtraEditors.SimpleButton()
        btnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(pnlHeader, ComponentModel.ISupportInitialize).BeginInit()
        pnlHeader.SuspendLayout()
        tblHeader.SuspendLayout()
        CType(pnlDetails, ComponentModel.ISupportInitialize).BeginInit()
        pnlDetails.SuspendLayout()
        tblMeta.SuspendLayout()
        CType(tabPreview, ComponentModel.ISupportInitialize).BeginInit()
        tabPreview.SuspendLayout()
        tpTriple.SuspendLayout()
        tblTriple.SuspendLayout()
        CType(picBefore.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(picAfter.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(picDiff.Properties, ComponentModel.ISupportInitialize).BeginInit()
        tpLargeDiff.SuspendLayout()
        CType(picLargeDiff.Properties, ComponentModel.ISupportInitialize).BeginInit()
        tpLargeAfter.SuspendLayout()
        CType(picLargeAfter.Properties, ComponentModel.ISupportInitialize).BeginInit()
        tpLargeBefore.SuspendLayout()
        CType(picLargeBefore.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(pnlFooter, ComponentModel.ISupportInitialize).BeginInit()
        pnlFooter.SuspendLayout()
        flpLeftActions.SuspendLayout()
        SuspendLayout()
        ' 
        ' pnlHeader
        ' 
        pnlHeader.AutoSize = True
        pnlHeader.AutoSizeMode = AutoSizeMode.GrowAndShrink
        pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlHeader.Controls.Add(tblHeader)
        pnlHeader.Dock = DockStyle.Top
        pnlHeader.Name = "pnlHeader"
        pnlHeader.Padding = New Padding(14, 10, 14, 10)
        pnlHeader.TabIndex = 0
        ' 
        ' tblHeader
        ' 
        tblHeader.AutoSize = True
        tblHeader.AutoSizeMode = AutoSizeMode.GrowAndShrink
        tblHeader.BackColor = Color.Transparent
        tblHeader.ColumnCount = 2
        tblHeader.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        tblHeader.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tblHeader.Controls.Add(lblTitleUrl, 0, 0)
        tblHeader.Controls.Add(lblBadge, 1, 0)
        tblHeader.Controls.Add(lblMetaLine, 0, 1)
        tblHeader.Dock = DockStyle.Fill
        tblHeader.Margin = New Padding(0)
        tblHeader.Name = "tblHeader"
        tblHeader.RowCount = 2
        tblHeader.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblHeader.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ' 
        ' lblTitleUrl
        ' 
        lblTitleUrl.Appearance.Font = New Font("Yu Gothic UI", 10F, FontStyle.Bold)
        lblTitleUrl.Appearance.Options.UseFont = True
        lblTitleUrl.AutoEllipsis = True
        lblTitleUrl.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblTitleUrl.Dock = DockStyle.Fill
        lblTitleUrl.Margin = New Padding(0, 0, 10, 4)
        lblTitleUrl.MinimumSize = New Size(200, 22)
        lblTitleUrl.Name = "lblTitleUrl"
        lblTitleUrl.Text = "https://example.com/"
        ' 
        ' lblBadge
        ' 
        lblBadge.Anchor = AnchorStyles.Right
        lblBadge.Appearance.Font = New Font("Yu Gothic UI", 9F, FontStyle.Bold)
        lblBadge.Appearance.Options.UseFont = True
        lblBadge.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblBadge.Margin = New Padding(0, 0, 0, 4)
        lblBadge.Name = "lblBadge"
        lblBadge.Padding = New Padding(8, 2, 8, 2)
        lblBadge.Text = "変更なし (0.00%)"
        ' 
        ' lblMetaLine
        ' 
        tblHeader.SetColumnSpan(lblMetaLine, 2)
        lblMetaLine.Appearance.Font = New Font("Yu Gothic UI", 8.5F)
        lblMetaLine.Appearance.ForeColor = Color.FromArgb(CByte(71), CByte(85), CByte(105))
        lblMetaLine.Appearance.Options.UseFont = True
        lblMetaLine.Appearance.Options.UseForeColor = True
        lblMetaLine.AutoEllipsis = True
        lblMetaLine.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblMetaLine.Dock = DockStyle.Fill
        lblMetaLine.Margin = New Padding(0)
        lblMetaLine.MinimumSize = New Size(200, 18)
        lblMetaLine.Name = "lblMetaLine"
        lblMetaLine.Text = "画面幅：PC (1440px)  |  状態：完了"
        ' 
        ' pnlDetails
        ' 
        pnlDetails.AutoSize = True
        pnlDetails.AutoSizeMode = AutoSizeMode.GrowAndShrink
        pnlDetails.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlDetails.Controls.Add(tblMeta)
        pnlDetails.Dock = DockStyle.Top
        pnlDetails.Name = "pnlDetails"
        pnlDetails.Padding = New Padding(12, 8, 12, 8)
        pnlDetails.TabIndex = 1
        ' 
        ' tblMeta
        ' 
        tblMeta.AutoSize = True
        tblMeta.AutoSizeMode = AutoSizeMode.GrowAndShrink
        tblMeta.BackColor = Color.Transparent
        tblMeta.ColumnCount = 4
        tblMeta.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tblMeta.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        tblMeta.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tblMeta.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        tblMeta.Controls.Add(lblDiffPixelsCaption, 0, 0)
        tblMeta.Controls.Add(lblDiffPixelsValue, 1, 0)
        tblMeta.Controls.Add(lblSizeCaption, 2, 0)
        tblMeta.Controls.Add(lblSizeValue, 3, 0)
        tblMeta.Controls.Add(lblAfterPathCaption, 0, 1)
        tblMeta.Controls.Add(lblAfterPathValue, 1, 1)
        tblMeta.Controls.Add(lblBeforePathCaption, 0, 2)
        tblMeta.Controls.Add(lblBeforePathValue, 1, 2)
        tblMeta.Controls.Add(lblErrorCaption, 0, 3)
        tblMeta.Controls.Add(lblErrorValue, 1, 3)
        tblMeta.Dock = DockStyle.Fill
        tblMeta.Margin = New Padding(0)
        tblMeta.Name = "tblMeta"
        tblMeta.RowCount = 4
        tblMeta.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblMeta.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblMeta.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblMeta.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        ' 
        ' lblDiffPixelsCaption
        ' 
        lblDiffPixelsCaption.Appearance.Font = New Font("Yu Gothic UI", 8.5F, FontStyle.Bold)
        lblDiffPixelsCaption.Appearance.ForeColor = Color.FromArgb(CByte(71), CByte(85), CByte(105))
        lblDiffPixelsCaption.Appearance.Options.UseFont = True
        lblDiffPixelsCaption.Appearance.Options.UseForeColor = True
        lblDiffPixelsCaption.Margin = New Padding(0, 2, 8, 4)
        lblDiffPixelsCaption.Name = "lblDiffPixelsCaption"
        lblDiffPixelsCaption.Text = "差分ピクセル数："
        ' 
        ' lblDiffPixelsValue
        ' 
        lblDiffPixelsValue.AutoEllipsis = True
        lblDiffPixelsValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblDiffPixelsValue.Dock = DockStyle.Fill
        lblDiffPixelsValue.Margin = New Padding(0, 2, 14, 4)
        lblDiffPixelsValue.MinimumSize = New Size(120, 18)
        lblDiffPixelsValue.Name = "lblDiffPixelsValue"
        lblDiffPixelsValue.Text = "-"
        ' 
        ' lblSizeCaption
        ' 
        lblSizeCaption.Appearance.Font = New Font("Yu Gothic UI", 8.5F, FontStyle.Bold)
        lblSizeCaption.Appearance.ForeColor = Color.FromArgb(CByte(71), CByte(85), CByte(105))
        lblSizeCaption.Appearance.Options.UseFont = True
        lblSizeCaption.Appearance.Options.UseForeColor = True
        lblSizeCaption.Margin = New Padding(0, 2, 8, 4)
        lblSizeCaption.Name = "lblSizeCaption"
        lblSizeCaption.Text = "画像サイズ："
        ' 
        ' lblSizeValue
        ' 
        lblSizeValue.AutoEllipsis = True
        lblSizeValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblSizeValue.Dock = DockStyle.Fill
        lblSizeValue.Margin = New Padding(0, 2, 0, 4)
        lblSizeValue.MinimumSize = New Size(120, 18)
        lblSizeValue.Name = "lblSizeValue"
        lblSizeValue.Text = "-"
        ' 
        ' lblAfterPathCaption
        ' 
        lblAfterPathCaption.Appearance.Font = New Font("Yu Gothic UI", 8.5F, FontStyle.Bold)
        lblAfterPathCaption.Appearance.ForeColor = Color.FromArgb(CByte(71), CByte(85), CByte(105))
        lblAfterPathCaption.Appearance.Options.UseFont = True
        lblAfterPathCaption.Appearance.Options.UseForeColor = True
        lblAfterPathCaption.Margin = New Padding(0, 2, 8, 4)
        lblAfterPathCaption.Name = "lblAfterPathCaption"
        lblAfterPathCaption.Text = "更新後ファイル："
        ' 
        ' lblAfterPathValue
        ' 
        tblMeta.SetColumnSpan(lblAfterPathValue, 3)
        lblAfterPathValue.AutoEllipsis = True
        lblAfterPathValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblAfterPathValue.Dock = DockStyle.Fill
        lblAfterPathValue.Margin = New Padding(0, 2, 0, 4)
        lblAfterPathValue.MinimumSize = New Size(200, 18)
        lblAfterPathValue.Name = "lblAfterPathValue"
        lblAfterPathValue.Text = "-"
        ' 
        ' lblBeforePathCaption
        ' 
        lblBeforePathCaption.Appearance.Font = New Font("Yu Gothic UI", 8.5F, FontStyle.Bold)
        lblBeforePathCaption.Appearance.ForeColor = Color.FromArgb(CByte(71), CByte(85), CByte(105))
        lblBeforePathCaption.Appearance.Options.UseFont = True
        lblBeforePathCaption.Appearance.Options.UseForeColor = True
        lblBeforePathCaption.Margin = New Padding(0, 2, 8, 4)
        lblBeforePathCaption.Name = "lblBeforePathCaption"
        lblBeforePathCaption.Text = "基準ファイル："
        ' 
        ' lblBeforePathValue
        ' 
        tblMeta.SetColumnSpan(lblBeforePathValue, 3)
        lblBeforePathValue.AutoEllipsis = True
        lblBeforePathValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblBeforePathValue.Dock = DockStyle.Fill
        lblBeforePathValue.Margin = New Padding(0, 2, 0, 4)
        lblBeforePathValue.MinimumSize = New Size(200, 18)
        lblBeforePathValue.Name = "lblBeforePathValue"
        lblBeforePathValue.Text = "-"
        ' 
        ' lblErrorCaption
        ' 
        lblErrorCaption.Appearance.Font = New Font("Yu Gothic UI", 8.5F, FontStyle.Bold)
        lblErrorCaption.Appearance.ForeColor = Color.FromArgb(CByte(185), CByte(28), CByte(28))
        lblErrorCaption.Appearance.Options.UseFont = True
        lblErrorCaption.Appearance.Options.UseForeColor = True
        lblErrorCaption.Margin = New Padding(0, 2, 8, 0)
        lblErrorCaption.Name = "lblErrorCaption"
        lblErrorCaption.Text = "エラー・備考："
        lblErrorCaption.Visible = False
        ' 
        ' lblErrorValue
        ' 
        tblMeta.SetColumnSpan(lblErrorValue, 3)
        lblErrorValue.Appearance.ForeColor = Color.FromArgb(CByte(185), CByte(28), CByte(28))
        lblErrorValue.Appearance.Options.UseForeColor = True
        lblErrorValue.Appearance.Options.UseTextOptions = True
        lblErrorValue.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        lblErrorValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        lblErrorValue.Dock = DockStyle.Fill
        lblErrorValue.Margin = New Padding(0, 2, 0, 0)
        lblErrorValue.Name = "lblErrorValue"
        lblErrorValue.Text = ""
        lblErrorValue.Visible = False
        ' 
        ' pnlFooter
        ' 
        pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlFooter.Controls.Add(flpLeftActions)
        pnlFooter.Controls.Add(btnClose)
        pnlFooter.Dock = DockStyle.Bottom
        pnlFooter.Height = 52
        pnlFooter.Name = "pnlFooter"
        pnlFooter.Padding = New Padding(12, 9, 14, 9)
        pnlFooter.TabIndex = 3
        ' 
        ' flpLeftActions
        ' 
        flpLeftActions.AutoSize = True
        flpLeftActions.AutoSizeMode = AutoSizeMode.GrowAndShrink
        flpLeftActions.BackColor = Color.Transparent
        flpLeftActions.Controls.Add(btnToggleZoom)
        flpLeftActions.Controls.Add(btnOpenDiff)
        flpLeftActions.Controls.Add(btnOpenAfter)
        flpLeftActions.Controls.Add(btnOpenBefore)
        flpLeftActions.Controls.Add(btnOpenFolder)
        flpLeftActions.Controls.Add(btnOpenUrl)
        flpLeftActions.Dock = DockStyle.Left
        flpLeftActions.Margin = New Padding(0)
        flpLeftActions.Name = "flpLeftActions"
        flpLeftActions.WrapContents = False
        ' 
        ' btnToggleZoom
        ' 
        btnToggleZoom.Margin = New Padding(0, 0, 6, 0)
        btnToggleZoom.Name = "btnToggleZoom"
        btnToggleZoom.Size = New Size(156, 32)
        btnToggleZoom.TabIndex = 0
        btnToggleZoom.Text = "表示：全体フィット"
        ' 
        ' btnOpenDiff
        ' 
        btnOpenDiff.Margin = New Padding(0, 0, 6, 0)
        btnOpenDiff.Name = "btnOpenDiff"
        btnOpenDiff.Size = New Size(116, 32)
        btnOpenDiff.TabIndex = 1
        btnOpenDiff.Text = "差分を開く"
        ' 
        ' btnOpenAfter
        ' 
        btnOpenAfter.Margin = New Padding(0, 0, 6, 0)
        btnOpenAfter.Name = "btnOpenAfter"
        btnOpenAfter.Size = New Size(124, 32)
        btnOpenAfter.TabIndex = 2
        btnOpenAfter.Text = "更新後を開く"
        ' 
        ' btnOpenBefore
        ' 
        btnOpenBefore.Margin = New Padding(0, 0, 6, 0)
        btnOpenBefore.Name = "btnOpenBefore"
        btnOpenBefore.Size = New Size(124, 32)
        btnOpenBefore.TabIndex = 3
        btnOpenBefore.Text = "更新前を開く"
        ' 
        ' btnOpenFolder
        ' 
        btnOpenFolder.Margin = New Padding(0, 0, 6, 0)
        btnOpenFolder.Name = "btnOpenFolder"
        btnOpenFolder.Size = New Size(134, 32)
        btnOpenFolder.TabIndex = 4
        btnOpenFolder.Text = "フォルダを開く"
        ' 
        ' btnOpenUrl
        ' 
        btnOpenUrl.Margin = New Padding(0)
        btnOpenUrl.Name = "btnOpenUrl"
        btnOpenUrl.Size = New Size(118, 32)
        btnOpenUrl.TabIndex = 5
        btnOpenUrl.Text = "URLを開く"
        ' 
        ' btnClose
        ' 
        btnClose.Appearance.Font = New Font("Yu Gothic UI", 9F, FontStyle.Bold)
        btnClose.Appearance.Options.UseFont = True
        btnClose.DialogResult = DialogResult.OK
        btnClose.Dock = DockStyle.Right
        btnClose.Name = "btnClose"
        btnClose.Size = New Size(102, 32)
        btnClose.TabIndex = 6
        btnClose.Text = "閉じる"
        ' 
        ' tabPreview
        ' 
        tabPreview.Dock = DockStyle.Fill
        tabPreview.Name = "tabPreview"
        tabPreview.SelectedTabPage = tpTriple
        tabPreview.TabIndex = 2
        tabPreview.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {tpTriple, tpLargeDiff, tpLargeAfter, tpLargeBefore})
        ' 
        ' tpTriple
        ' 
        tpTriple.Controls.Add(tblTriple)
        tpTriple.Name = "tpTriple"
        tpTriple.Text = "3面並列（更新前 / 更新後 / 差分）"
        ' 
        ' tblTriple
        ' 
        tblTriple.BackColor = Color.Transparent
        tblTriple.ColumnCount = 3
        tblTriple.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        tblTriple.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        tblTriple.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33334F))
        tblTriple.Controls.Add(lblBeforeTitle, 0, 0)
        tblTriple.Controls.Add(lblAfterTitle, 1, 0)
        tblTriple.Controls.Add(lblDiffTitle, 2, 0)
        tblTriple.Controls.Add(picBefore, 0, 1)
        tblTriple.Controls.Add(picAfter, 1, 1)
        tblTriple.Controls.Add(picDiff, 2, 1)
        tblTriple.Dock = DockStyle.Fill
        tblTriple.Name = "tblTriple"
        tblTriple.Padding = New Padding(4)
        tblTriple.RowCount = 2
        tblTriple.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tblTriple.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        ' 
        ' lblBeforeTitle
        ' 
        lblBeforeTitle.Appearance.Font = New Font("Yu Gothic UI", 8.8F, FontStyle.Bold)
        lblBeforeTitle.Appearance.Options.UseFont = True
        lblBeforeTitle.Appearance.Options.UseTextOptions = True
        lblBeforeTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblBeforeTitle.Dock = DockStyle.Fill
        lblBeforeTitle.Margin = New Padding(3, 2, 3, 2)
        lblBeforeTitle.Name = "lblBeforeTitle"
        lblBeforeTitle.Padding = New Padding(4)
        lblBeforeTitle.Text = "更新前（基準画像）"
        ' 
        ' lblAfterTitle
        ' 
        lblAfterTitle.Appearance.Font = New Font("Yu Gothic UI", 8.8F, FontStyle.Bold)
        lblAfterTitle.Appearance.Options.UseFont = True
        lblAfterTitle.Appearance.Options.UseTextOptions = True
        lblAfterTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblAfterTitle.Dock = DockStyle.Fill
        lblAfterTitle.Margin = New Padding(3, 2, 3, 2)
        lblAfterTitle.Name = "lblAfterTitle"
        lblAfterTitle.Padding = New Padding(4)
        lblAfterTitle.Text = "更新後（今回撮影）"
        ' 
        ' lblDiffTitle
        ' 
        lblDiffTitle.Appearance.Font = New Font("Yu Gothic UI", 8.8F, FontStyle.Bold)
        lblDiffTitle.Appearance.Options.UseFont = True
        lblDiffTitle.Appearance.Options.UseTextOptions = True
        lblDiffTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblDiffTitle.Dock = DockStyle.Fill
        lblDiffTitle.Margin = New Padding(3, 2, 3, 2)
        lblDiffTitle.Name = "lblDiffTitle"
        lblDiffTitle.Padding = New Padding(4)
        lblDiffTitle.Text = "差分ハイライト"
        ' 
        ' picBefore
        ' 
        picBefore.Dock = DockStyle.Fill
        picBefore.Margin = New Padding(3)
        picBefore.Name = "picBefore"
        picBefore.Properties.AllowScrollViaMouseDrag = True
        picBefore.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.True
        picBefore.Properties.NullText = "基準画像なし"
        picBefore.Properties.PictureAlignment = ContentAlignment.TopCenter
        picBefore.Properties.ReadOnly = True
        picBefore.Properties.ShowMenu = False
        picBefore.Properties.ShowScrollBars = True
        picBefore.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        ' 
        ' picAfter
        ' 
        picAfter.Dock = DockStyle.Fill
        picAfter.Margin = New Padding(3)
        picAfter.Name = "picAfter"
        picAfter.Properties.AllowScrollViaMouseDrag = True
        picAfter.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.True
        picAfter.Properties.NullText = "撮影画像なし"
        picAfter.Properties.PictureAlignment = ContentAlignment.TopCenter
        picAfter.Properties.ReadOnly = True
        picAfter.Properties.ShowMenu = False
        picAfter.Properties.ShowScrollBars = True
        picAfter.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        ' 
        ' picDiff
        ' 
        picDiff.Dock = DockStyle.Fill
        picDiff.Margin = New Padding(3)
        picDiff.Name = "picDiff"
        picDiff.Properties.AllowScrollViaMouseDrag = True
        picDiff.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.True
        picDiff.Properties.NullText = "差分なし / 未比較"
        picDiff.Properties.PictureAlignment = ContentAlignment.TopCenter
        picDiff.Properties.ReadOnly = True
        picDiff.Properties.ShowMenu = False
        picDiff.Properties.ShowScrollBars = True
        picDiff.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        ' 
        ' tpLargeDiff
        ' 
        tpLargeDiff.Controls.Add(picLargeDiff)
        tpLargeDiff.Name = "tpLargeDiff"
        tpLargeDiff.Text = "拡大：差分ハイライト"
        ' 
        ' picLargeDiff
        ' 
        picLargeDiff.Dock = DockStyle.Fill
        picLargeDiff.Name = "picLargeDiff"
        picLargeDiff.Properties.AllowScrollViaMouseDrag = True
        picLargeDiff.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.True
        picLargeDiff.Properties.NullText = "差分画像はありません"
        picLargeDiff.Properties.PictureAlignment = ContentAlignment.TopCenter
        picLargeDiff.Properties.ReadOnly = True
        picLargeDiff.Properties.ShowMenu = False
        picLargeDiff.Properties.ShowScrollBars = True
        picLargeDiff.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        ' 
        ' tpLargeAfter
        ' 
        tpLargeAfter.Controls.Add(picLargeAfter)
        tpLargeAfter.Name = "tpLargeAfter"
        tpLargeAfter.Text = "拡大：更新後"
        ' 
        ' picLargeAfter
        ' 
        picLargeAfter.Dock = DockStyle.Fill
        picLargeAfter.Name = "picLargeAfter"
        picLargeAfter.Properties.AllowScrollViaMouseDrag = True
        picLargeAfter.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.True
        picLargeAfter.Properties.NullText = "撮影画像はありません"
        picLargeAfter.Properties.PictureAlignment = ContentAlignment.TopCenter
        picLargeAfter.Properties.ReadOnly = True
        picLargeAfter.Properties.ShowMenu = False
        picLargeAfter.Properties.ShowScrollBars = True
        picLargeAfter.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        ' 
        ' tpLargeBefore
        ' 
        tpLargeBefore.Controls.Add(picLargeBefore)
        tpLargeBefore.Name = "tpLargeBefore"
        tpLargeBefore.Text = "拡大：更新前（基準）"
        ' 
        ' picLargeBefore
        ' 
        picLargeBefore.Dock = DockStyle.Fill
        picLargeBefore.Name = "picLargeBefore"
        picLargeBefore.Properties.AllowScrollViaMouseDrag = True
        picLargeBefore.Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.True
        picLargeBefore.Properties.NullText = "基準画像はありません"
        picLargeBefore.Properties.PictureAlignment = ContentAlignment.TopCenter
        picLargeBefore.Properties.ReadOnly = True
        picLargeBefore.Properties.ShowMenu = False
        picLargeBefore.Properties.ShowScrollBars = True
        picLargeBefore.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        ' 
        ' DiffDetailDialog
        ' 
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        CancelButton = btnClose
        ClientSize = New Size(980, 640)
        Controls.Add(tabPreview)
        Controls.Add(pnlDetails)
        Controls.Add(pnlHeader)
        Controls.Add(pnlFooter)
        MinimumSize = New Size(940, 520)
        Name = "DiffDetailDialog"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Text = "差分詳細・画像比較"
        CType(pnlHeader, ComponentModel.ISupportInitialize).EndInit()
        pnlHeader.ResumeLayout(False)
        pnlHeader.PerformLayout()
        tblHeader.ResumeLayout(False)
        tblHeader.PerformLayout()
        CType(pnlDetails, ComponentModel.ISupportInitialize).EndInit()
        pnlDetails.ResumeLayout(False)
        pnlDetails.PerformLayout()
        tblMeta.ResumeLayout(False)
        tblMeta.PerformLayout()
        CType(tabPreview, ComponentModel.ISupportInitialize).EndInit()
        tabPreview.ResumeLayout(False)
        tpTriple.ResumeLayout(False)
        tblTriple.ResumeLayout(False)
        tblTriple.PerformLayout()
        CType(picBefore.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(picAfter.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(picDiff.Properties, ComponentModel.ISupportInitialize).EndInit()
        tpLargeDiff.ResumeLayout(False)
        CType(picLargeDiff.Properties, ComponentModel.ISupportInitialize).EndInit()
        tpLargeAfter.ResumeLayout(False)
        CType(picLargeAfter.Properties, ComponentModel.ISupportInitialize).EndInit()
        tpLargeBefore.ResumeLayout(False)
        CType(picLargeBefore.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(pnlFooter, ComponentModel.ISupportInitialize).EndInit()
        pnlFooter.ResumeLayout(False)
        pnlFooter.PerformLayout()
        flpLeftActions.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblHeader As TableLayoutPanel
    Friend WithEvents lblTitleUrl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblBadge As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblMetaLine As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlDetails As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblMeta As TableLayoutPanel
    Friend WithEvents lblDiffPixelsCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDiffPixelsValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSizeCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSizeValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblAfterPathCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblAfterPathValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblBeforePathCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblBeforePathValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblErrorCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblErrorValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents tabPreview As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tpTriple As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tblTriple As TableLayoutPanel
    Friend WithEvents lblBeforeTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblAfterTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDiffTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents picBefore As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents picAfter As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents picDiff As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents tpLargeDiff As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents picLargeDiff As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents tpLargeAfter As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents picLargeAfter As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents tpLargeBefore As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents picLargeBefore As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents flpLeftActions As FlowLayoutPanel
    Friend WithEvents btnToggleZoom As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOpenDiff As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOpenAfter As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOpenBefore As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOpenFolder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnOpenUrl As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton

End Class
