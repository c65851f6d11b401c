<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsDialog
    Inherits DevExpress.XtraEditors.XtraForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.toolTipControllerSettings = New DevExpress.Utils.ToolTipController(Me.components)
        Me.pnlBody = New DevExpress.XtraEditors.PanelControl()
        Me.tblMain = New System.Windows.Forms.TableLayoutPanel()
        Me.grpCapture = New DevExpress.XtraEditors.GroupControl()
        Me.tblCapture = New System.Windows.Forms.TableLayoutPanel()
        Me.lblFormatCaption = New DevExpress.XtraEditors.LabelControl()
        Me.cboFormat = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblWaitMsCaption = New DevExpress.XtraEditors.LabelControl()
        Me.flpWaitMs = New System.Windows.Forms.FlowLayoutPanel()
        Me.spnWaitMs = New DevExpress.XtraEditors.SpinEdit()
        Me.lblWaitMsHint = New DevExpress.XtraEditors.LabelControl()
        Me.chkLazyScroll = New DevExpress.XtraEditors.CheckEdit()
        Me.grpOutputDiff = New DevExpress.XtraEditors.GroupControl()
        Me.tblOutputDiff = New System.Windows.Forms.TableLayoutPanel()
        Me.lblOutputFolderCaption = New DevExpress.XtraEditors.LabelControl()
        Me.txtOutputFolder = New DevExpress.XtraEditors.ButtonEdit()
        Me.lblToleranceCaption = New DevExpress.XtraEditors.LabelControl()
        Me.flpTolerance = New System.Windows.Forms.FlowLayoutPanel()
        Me.spnTolerance = New DevExpress.XtraEditors.SpinEdit()
        Me.lblToleranceHint = New DevExpress.XtraEditors.LabelControl()
        Me.pnlFooter = New DevExpress.XtraEditors.PanelControl()
        Me.flpFooterButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.folderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        Me.tblMain.SuspendLayout()
        CType(Me.grpCapture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCapture.SuspendLayout()
        Me.tblCapture.SuspendLayout()
        CType(Me.cboFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.flpWaitMs.SuspendLayout()
        CType(Me.spnWaitMs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkLazyScroll.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpOutputDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpOutputDiff.SuspendLayout()
        Me.tblOutputDiff.SuspendLayout()
        CType(Me.txtOutputFolder.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.flpTolerance.SuspendLayout()
        CType(Me.spnTolerance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.flpFooterButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolTipControllerSettings
        '
        Me.toolTipControllerSettings.AllowHtmlText = True
        Me.toolTipControllerSettings.AutoPopDelay = 10000
        Me.toolTipControllerSettings.InitialDelay = 300
        Me.toolTipControllerSettings.ToolTipType = DevExpress.Utils.ToolTipType.SuperTip
        '
        'pnlFooter
        '
        Me.pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlFooter.Controls.Add(Me.flpFooterButtons)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Height = 52
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Padding = New System.Windows.Forms.Padding(12, 9, 14, 9)
        Me.pnlFooter.TabIndex = 1
        '
        'flpFooterButtons
        '
        Me.flpFooterButtons.AutoSize = True
        Me.flpFooterButtons.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpFooterButtons.BackColor = System.Drawing.Color.Transparent
        Me.flpFooterButtons.Controls.Add(Me.btnCancel)
        Me.flpFooterButtons.Controls.Add(Me.btnOk)
        Me.flpFooterButtons.Dock = System.Windows.Forms.DockStyle.Right
        Me.flpFooterButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpFooterButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.flpFooterButtons.Name = "flpFooterButtons"
        Me.flpFooterButtons.WrapContents = False
        '
        'btnOk
        '
        Me.btnOk.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnOk.Appearance.Options.UseFont = True
        Me.btnOk.Margin = New System.Windows.Forms.Padding(0, 0, 8, 0)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(104, 32)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(112, 32)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "キャンセル"
        '
        'pnlBody
        '
        Me.pnlBody.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlBody.Controls.Add(Me.tblMain)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Padding = New System.Windows.Forms.Padding(14, 12, 14, 10)
        Me.pnlBody.TabIndex = 0
        '
        'tblMain
        '
        Me.tblMain.AutoSize = True
        Me.tblMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblMain.BackColor = System.Drawing.Color.Transparent
        Me.tblMain.ColumnCount = 1
        Me.tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMain.Controls.Add(Me.grpCapture, 0, 0)
        Me.tblMain.Controls.Add(Me.grpOutputDiff, 0, 1)
        Me.tblMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tblMain.Name = "tblMain"
        Me.tblMain.RowCount = 2
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'grpCapture
        '
        Me.grpCapture.AppearanceCaption.Font = New System.Drawing.Font("Yu Gothic UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.grpCapture.AppearanceCaption.Options.UseFont = True
        Me.grpCapture.AutoSize = True
        Me.grpCapture.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpCapture.Controls.Add(Me.tblCapture)
        Me.grpCapture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpCapture.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.grpCapture.Name = "grpCapture"
        Me.grpCapture.Padding = New System.Windows.Forms.Padding(12, 8, 12, 10)
        Me.grpCapture.TabIndex = 0
        Me.grpCapture.Text = "撮影オプション"
        '
        'tblCapture
        '
        Me.tblCapture.AutoSize = True
        Me.tblCapture.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblCapture.BackColor = System.Drawing.Color.Transparent
        Me.tblCapture.ColumnCount = 2
        Me.tblCapture.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblCapture.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblCapture.Controls.Add(Me.lblFormatCaption, 0, 0)
        Me.tblCapture.Controls.Add(Me.cboFormat, 1, 0)
        Me.tblCapture.Controls.Add(Me.lblWaitMsCaption, 0, 1)
        Me.tblCapture.Controls.Add(Me.flpWaitMs, 1, 1)
        Me.tblCapture.Controls.Add(Me.chkLazyScroll, 0, 2)
        Me.tblCapture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblCapture.Margin = New System.Windows.Forms.Padding(0)
        Me.tblCapture.Name = "tblCapture"
        Me.tblCapture.RowCount = 3
        Me.tblCapture.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblCapture.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblCapture.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'lblFormatCaption
        '
        Me.lblFormatCaption.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblFormatCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblFormatCaption.Margin = New System.Windows.Forms.Padding(0, 4, 12, 8)
        Me.lblFormatCaption.Name = "lblFormatCaption"
        Me.lblFormatCaption.TabIndex = 0
        Me.lblFormatCaption.Text = "保存形式："
        '
        'cboFormat
        '
        Me.cboFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboFormat.EditValue = "PNG（画質劣化なし・差分比較推奨）"
        Me.cboFormat.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.cboFormat.Name = "cboFormat"
        Me.cboFormat.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboFormat.Properties.Items.AddRange(New Object() {"PNG（画質劣化なし・差分比較推奨）", "JPG（軽量保存・品質90%）"})
        Me.cboFormat.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.cboFormat.TabIndex = 1
        Me.cboFormat.ToolTipController = Me.toolTipControllerSettings
        '
        'lblWaitMsCaption
        '
        Me.lblWaitMsCaption.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblWaitMsCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblWaitMsCaption.Margin = New System.Windows.Forms.Padding(0, 4, 12, 8)
        Me.lblWaitMsCaption.Name = "lblWaitMsCaption"
        Me.lblWaitMsCaption.TabIndex = 2
        Me.lblWaitMsCaption.Text = "読込後待機（ミリ秒）："
        '
        'flpWaitMs
        '
        Me.flpWaitMs.AutoSize = True
        Me.flpWaitMs.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpWaitMs.BackColor = System.Drawing.Color.Transparent
        Me.flpWaitMs.Controls.Add(Me.spnWaitMs)
        Me.flpWaitMs.Controls.Add(Me.lblWaitMsHint)
        Me.flpWaitMs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpWaitMs.Margin = New System.Windows.Forms.Padding(0, 0, 0, 8)
        Me.flpWaitMs.Name = "flpWaitMs"
        Me.flpWaitMs.WrapContents = False
        '
        'spnWaitMs
        '
        Me.spnWaitMs.EditValue = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.spnWaitMs.Margin = New System.Windows.Forms.Padding(0, 0, 8, 0)
        Me.spnWaitMs.Name = "spnWaitMs"
        Me.spnWaitMs.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.spnWaitMs.Properties.Increment = New Decimal(New Integer() {200, 0, 0, 0})
        Me.spnWaitMs.Properties.IsFloatValue = False
        Me.spnWaitMs.Properties.MaxValue = New Decimal(New Integer() {15000, 0, 0, 0})
        Me.spnWaitMs.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.spnWaitMs.Size = New System.Drawing.Size(112, 24)
        Me.spnWaitMs.TabIndex = 3
        Me.spnWaitMs.ToolTipController = Me.toolTipControllerSettings
        '
        'lblWaitMsHint
        '
        Me.lblWaitMsHint.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.2!)
        Me.lblWaitMsHint.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblWaitMsHint.Appearance.Options.UseFont = True
        Me.lblWaitMsHint.Appearance.Options.UseForeColor = True
        Me.lblWaitMsHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblWaitMsHint.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.lblWaitMsHint.Name = "lblWaitMsHint"
        Me.lblWaitMsHint.Text = "※ 推奨 1000〜2000（1000＝1秒）"
        '
        'chkLazyScroll
        '
        Me.tblCapture.SetColumnSpan(Me.chkLazyScroll, 2)
        Me.chkLazyScroll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkLazyScroll.EditValue = True
        Me.chkLazyScroll.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.chkLazyScroll.Name = "chkLazyScroll"
        Me.chkLazyScroll.Properties.Caption = "スクロールして遅延読み込み画像を表示してから撮影する"
        Me.chkLazyScroll.Size = New System.Drawing.Size(420, 24)
        Me.chkLazyScroll.TabIndex = 4
        Me.chkLazyScroll.ToolTipController = Me.toolTipControllerSettings
        '
        'grpOutputDiff
        '
        Me.grpOutputDiff.AppearanceCaption.Font = New System.Drawing.Font("Yu Gothic UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.grpOutputDiff.AppearanceCaption.Options.UseFont = True
        Me.grpOutputDiff.AutoSize = True
        Me.grpOutputDiff.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpOutputDiff.Controls.Add(Me.tblOutputDiff)
        Me.grpOutputDiff.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpOutputDiff.Margin = New System.Windows.Forms.Padding(0)
        Me.grpOutputDiff.Name = "grpOutputDiff"
        Me.grpOutputDiff.Padding = New System.Windows.Forms.Padding(12, 8, 12, 10)
        Me.grpOutputDiff.TabIndex = 1
        Me.grpOutputDiff.Text = "保存先フォルダ・差分比較設定"
        '
        'tblOutputDiff
        '
        Me.tblOutputDiff.AutoSize = True
        Me.tblOutputDiff.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblOutputDiff.BackColor = System.Drawing.Color.Transparent
        Me.tblOutputDiff.ColumnCount = 2
        Me.tblOutputDiff.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblOutputDiff.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblOutputDiff.Controls.Add(Me.lblOutputFolderCaption, 0, 0)
        Me.tblOutputDiff.Controls.Add(Me.txtOutputFolder, 0, 1)
        Me.tblOutputDiff.Controls.Add(Me.lblToleranceCaption, 0, 2)
        Me.tblOutputDiff.Controls.Add(Me.flpTolerance, 1, 2)
        Me.tblOutputDiff.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblOutputDiff.Margin = New System.Windows.Forms.Padding(0)
        Me.tblOutputDiff.Name = "tblOutputDiff"
        Me.tblOutputDiff.RowCount = 3
        Me.tblOutputDiff.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblOutputDiff.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblOutputDiff.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'lblOutputFolderCaption
        '
        Me.tblOutputDiff.SetColumnSpan(Me.lblOutputFolderCaption, 2)
        Me.lblOutputFolderCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblOutputFolderCaption.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.lblOutputFolderCaption.Name = "lblOutputFolderCaption"
        Me.lblOutputFolderCaption.TabIndex = 0
        Me.lblOutputFolderCaption.Text = "保存先フォルダ（今回撮影分）："
        '
        'txtOutputFolder
        '
        Me.tblOutputDiff.SetColumnSpan(Me.txtOutputFolder, 2)
        Me.txtOutputFolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtOutputFolder.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.txtOutputFolder.Name = "txtOutputFolder"
        Me.txtOutputFolder.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.txtOutputFolder.TabIndex = 1
        Me.txtOutputFolder.ToolTipController = Me.toolTipControllerSettings
        '
        'lblToleranceCaption
        '
        Me.lblToleranceCaption.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblToleranceCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblToleranceCaption.Margin = New System.Windows.Forms.Padding(0, 4, 12, 0)
        Me.lblToleranceCaption.Name = "lblToleranceCaption"
        Me.lblToleranceCaption.TabIndex = 2
        Me.lblToleranceCaption.Text = "許容色差 (0〜50)："
        '
        'flpTolerance
        '
        Me.flpTolerance.AutoSize = True
        Me.flpTolerance.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.flpTolerance.BackColor = System.Drawing.Color.Transparent
        Me.flpTolerance.Controls.Add(Me.spnTolerance)
        Me.flpTolerance.Controls.Add(Me.lblToleranceHint)
        Me.flpTolerance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpTolerance.Margin = New System.Windows.Forms.Padding(0)
        Me.flpTolerance.Name = "flpTolerance"
        Me.flpTolerance.WrapContents = False
        '
        'spnTolerance
        '
        Me.spnTolerance.EditValue = New Decimal(New Integer() {8, 0, 0, 0})
        Me.spnTolerance.Margin = New System.Windows.Forms.Padding(0, 0, 8, 0)
        Me.spnTolerance.Name = "spnTolerance"
        Me.spnTolerance.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.spnTolerance.Properties.IsFloatValue = False
        Me.spnTolerance.Properties.MaxValue = New Decimal(New Integer() {50, 0, 0, 0})
        Me.spnTolerance.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.spnTolerance.Size = New System.Drawing.Size(80, 24)
        Me.spnTolerance.TabIndex = 3
        Me.spnTolerance.ToolTipController = Me.toolTipControllerSettings
        '
        'lblToleranceHint
        '
        Me.lblToleranceHint.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.2!)
        Me.lblToleranceHint.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblToleranceHint.Appearance.Options.UseFont = True
        Me.lblToleranceHint.Appearance.Options.UseForeColor = True
        Me.lblToleranceHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblToleranceHint.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.lblToleranceHint.Name = "lblToleranceHint"
        Me.lblToleranceHint.Text = "※ 0=厳密一致 / 8=標準推奨"
        '
        'SettingsDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(550, 352)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlFooter)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "詳細設定"
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        Me.pnlBody.PerformLayout()
        Me.tblMain.ResumeLayout(False)
        Me.tblMain.PerformLayout()
        CType(Me.grpCapture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCapture.ResumeLayout(False)
        Me.grpCapture.PerformLayout()
        Me.tblCapture.ResumeLayout(False)
        Me.tblCapture.PerformLayout()
        CType(Me.cboFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.flpWaitMs.ResumeLayout(False)
        Me.flpWaitMs.PerformLayout()
        CType(Me.spnWaitMs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkLazyScroll.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpOutputDiff, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpOutputDiff.ResumeLayout(False)
        Me.grpOutputDiff.PerformLayout()
        Me.tblOutputDiff.ResumeLayout(False)
        Me.tblOutputDiff.PerformLayout()
        CType(Me.txtOutputFolder.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.flpTolerance.ResumeLayout(False)
        Me.flpTolerance.PerformLayout()
        CType(Me.spnTolerance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.flpFooterButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents toolTipControllerSettings As DevExpress.Utils.ToolTipController
    Friend WithEvents pnlBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblMain As TableLayoutPanel
    Friend WithEvents grpCapture As DevExpress.XtraEditors.GroupControl
    Friend WithEvents tblCapture As TableLayoutPanel
    Friend WithEvents lblFormatCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cboFormat As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblWaitMsCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents flpWaitMs As FlowLayoutPanel
    Friend WithEvents spnWaitMs As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblWaitMsHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkLazyScroll As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents grpOutputDiff As DevExpress.XtraEditors.GroupControl
    Friend WithEvents tblOutputDiff As TableLayoutPanel
    Friend WithEvents lblOutputFolderCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtOutputFolder As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents lblToleranceCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents flpTolerance As FlowLayoutPanel
    Friend WithEvents spnTolerance As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblToleranceHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents flpFooterButtons As FlowLayoutPanel
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents folderBrowserDialog As FolderBrowserDialog
End Class
