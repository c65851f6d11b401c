<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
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
        Me.pnlHeader = New DevExpress.XtraEditors.PanelControl()
        Me.tblHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.picLogo = New DevExpress.XtraEditors.PictureEdit()
        Me.tblHeaderText = New System.Windows.Forms.TableLayoutPanel()
        Me.lblAppName = New DevExpress.XtraEditors.LabelControl()
        Me.lblVersion = New DevExpress.XtraEditors.LabelControl()
        Me.pnlBody = New DevExpress.XtraEditors.PanelControl()
        Me.tblBody = New System.Windows.Forms.TableLayoutPanel()
        Me.lblDescription = New DevExpress.XtraEditors.LabelControl()
        Me.lblEnvironment = New DevExpress.XtraEditors.LabelControl()
        Me.lblNotice = New DevExpress.XtraEditors.LabelControl()
        Me.pnlLinks = New DevExpress.XtraEditors.PanelControl()
        Me.tblLinks = New System.Windows.Forms.TableLayoutPanel()
        Me.lnkLatestVersion = New System.Windows.Forms.LinkLabel()
        Me.lnkDalrilinSite = New System.Windows.Forms.LinkLabel()
        Me.pnlFooter = New DevExpress.XtraEditors.PanelControl()
        Me.lblCopyright = New DevExpress.XtraEditors.LabelControl()
        Me.btnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        Me.tblHeader.SuspendLayout()
        CType(Me.picLogo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tblHeaderText.SuspendLayout()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        Me.tblBody.SuspendLayout()
        CType(Me.pnlLinks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLinks.SuspendLayout()
        Me.tblLinks.SuspendLayout()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.AutoSize = True
        Me.pnlHeader.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlHeader.Controls.Add(Me.tblHeader)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(16, 14, 16, 14)
        Me.pnlHeader.TabIndex = 0
        '
        'tblHeader
        '
        Me.tblHeader.AutoSize = True
        Me.tblHeader.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblHeader.BackColor = System.Drawing.Color.Transparent
        Me.tblHeader.ColumnCount = 2
        Me.tblHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblHeader.Controls.Add(Me.picLogo, 0, 0)
        Me.tblHeader.Controls.Add(Me.tblHeaderText, 1, 0)
        Me.tblHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.tblHeader.Name = "tblHeader"
        Me.tblHeader.RowCount = 1
        Me.tblHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'picLogo
        '
        Me.picLogo.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.picLogo.Margin = New System.Windows.Forms.Padding(0, 0, 12, 0)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.picLogo.Properties.Appearance.Options.UseBackColor = True
        Me.picLogo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.picLogo.Properties.ReadOnly = True
        Me.picLogo.Properties.ShowMenu = False
        Me.picLogo.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.picLogo.Size = New System.Drawing.Size(40, 40)
        Me.picLogo.TabIndex = 0
        Me.picLogo.TabStop = False
        '
        'tblHeaderText
        '
        Me.tblHeaderText.AutoSize = True
        Me.tblHeaderText.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblHeaderText.BackColor = System.Drawing.Color.Transparent
        Me.tblHeaderText.ColumnCount = 1
        Me.tblHeaderText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblHeaderText.Controls.Add(Me.lblAppName, 0, 0)
        Me.tblHeaderText.Controls.Add(Me.lblVersion, 0, 1)
        Me.tblHeaderText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblHeaderText.Margin = New System.Windows.Forms.Padding(0)
        Me.tblHeaderText.Name = "tblHeaderText"
        Me.tblHeaderText.RowCount = 2
        Me.tblHeaderText.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblHeaderText.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'lblAppName
        '
        Me.lblAppName.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblAppName.Appearance.Options.UseFont = True
        Me.lblAppName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        Me.lblAppName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAppName.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.lblAppName.Name = "lblAppName"
        Me.lblAppName.Text = "全ページ縦長スクショ＆表示崩れチェッカー by DALRILIN2"
        '
        'lblVersion
        '
        Me.lblVersion.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lblVersion.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.lblVersion.Appearance.Options.UseFont = True
        Me.lblVersion.Appearance.Options.UseForeColor = True
        Me.lblVersion.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblVersion.Margin = New System.Windows.Forms.Padding(0)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Text = "バージョン 1.0.0"
        '
        'pnlBody
        '
        Me.pnlBody.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlBody.Controls.Add(Me.tblBody)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Padding = New System.Windows.Forms.Padding(16, 14, 16, 12)
        Me.pnlBody.TabIndex = 1
        '
        'tblBody
        '
        Me.tblBody.AutoSize = True
        Me.tblBody.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblBody.BackColor = System.Drawing.Color.Transparent
        Me.tblBody.ColumnCount = 1
        Me.tblBody.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblBody.Controls.Add(Me.lblDescription, 0, 0)
        Me.tblBody.Controls.Add(Me.lblEnvironment, 0, 1)
        Me.tblBody.Controls.Add(Me.pnlLinks, 0, 2)
        Me.tblBody.Controls.Add(Me.lblNotice, 0, 3)
        Me.tblBody.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblBody.Margin = New System.Windows.Forms.Padding(0)
        Me.tblBody.Name = "tblBody"
        Me.tblBody.RowCount = 4
        Me.tblBody.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblBody.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblBody.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblBody.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'lblDescription
        '
        Me.lblDescription.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lblDescription.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.lblDescription.Appearance.Options.UseFont = True
        Me.lblDescription.Appearance.Options.UseForeColor = True
        Me.lblDescription.Appearance.Options.UseTextOptions = True
        Me.lblDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.lblDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDescription.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Text = "PC（1440px）・タブレット（768px）・スマホ（390px）の各画面幅でWebページ最下部までの縦長スクリー" &
    "ンショットを一括撮影し、更新前後のピクセル差分チェックと納品確認用HTML一覧ギャラリー生成を行うWind" &
    "ows無料ツールです。"
        '
        'lblEnvironment
        '
        Me.lblEnvironment.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.lblEnvironment.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(71, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.lblEnvironment.Appearance.Options.UseFont = True
        Me.lblEnvironment.Appearance.Options.UseForeColor = True
        Me.lblEnvironment.Appearance.Options.UseTextOptions = True
        Me.lblEnvironment.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.lblEnvironment.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        Me.lblEnvironment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEnvironment.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.lblEnvironment.Name = "lblEnvironment"
        Me.lblEnvironment.Text = "動作環境：Windows 10 / 11"
        '
        'pnlLinks
        '
        Me.pnlLinks.AutoSize = True
        Me.pnlLinks.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlLinks.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlLinks.Controls.Add(Me.tblLinks)
        Me.pnlLinks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLinks.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.pnlLinks.Name = "pnlLinks"
        Me.pnlLinks.Padding = New System.Windows.Forms.Padding(12, 10, 12, 10)
        '
        'tblLinks
        '
        Me.tblLinks.AutoSize = True
        Me.tblLinks.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblLinks.BackColor = System.Drawing.Color.Transparent
        Me.tblLinks.ColumnCount = 1
        Me.tblLinks.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblLinks.Controls.Add(Me.lnkLatestVersion, 0, 0)
        Me.tblLinks.Controls.Add(Me.lnkDalrilinSite, 0, 1)
        Me.tblLinks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblLinks.Margin = New System.Windows.Forms.Padding(0)
        Me.tblLinks.Name = "tblLinks"
        Me.tblLinks.RowCount = 2
        Me.tblLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'lnkLatestVersion
        '
        Me.lnkLatestVersion.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(78, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.lnkLatestVersion.AutoSize = True
        Me.lnkLatestVersion.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lnkLatestVersion.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkLatestVersion.LinkColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.lnkLatestVersion.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.lnkLatestVersion.Name = "lnkLatestVersion"
        Me.lnkLatestVersion.TabStop = True
        Me.lnkLatestVersion.Text = "最新版を確認する：https://dalrilin2-web.example/freesoft/"
        Me.lnkLatestVersion.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(123, Byte), Integer))
        '
        'lnkDalrilinSite
        '
        Me.lnkDalrilinSite.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(78, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.lnkDalrilinSite.AutoSize = True
        Me.lnkDalrilinSite.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lnkDalrilinSite.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkDalrilinSite.LinkColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(91, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.lnkDalrilinSite.Margin = New System.Windows.Forms.Padding(0)
        Me.lnkDalrilinSite.Name = "lnkDalrilinSite"
        Me.lnkDalrilinSite.TabStop = True
        Me.lnkDalrilinSite.Text = "提供：HP作成ソフト DALRILIN2（https://dalrilin2-web.example/）"
        Me.lnkDalrilinSite.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(91, Byte), Integer), CType(CType(158, Byte), Integer))
        '
        'lblNotice
        '
        Me.lblNotice.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.2!)
        Me.lblNotice.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblNotice.Appearance.Options.UseFont = True
        Me.lblNotice.Appearance.Options.UseForeColor = True
        Me.lblNotice.Appearance.Options.UseTextOptions = True
        Me.lblNotice.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.lblNotice.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        Me.lblNotice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNotice.Margin = New System.Windows.Forms.Padding(0)
        Me.lblNotice.Name = "lblNotice"
        Me.lblNotice.Text = "※ 本ツールは自動アップデート通信を行いません。最新版の公開状況は上記URLよりご確認ください。"
        '
        'pnlFooter
        '
        Me.pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlFooter.Controls.Add(Me.lblCopyright)
        Me.pnlFooter.Controls.Add(Me.btnClose)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Height = 52
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Padding = New System.Windows.Forms.Padding(16, 10, 16, 10)
        Me.pnlFooter.TabIndex = 2
        '
        'lblCopyright
        '
        Me.lblCopyright.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 8.5!)
        Me.lblCopyright.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(116, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblCopyright.Appearance.Options.UseFont = True
        Me.lblCopyright.Appearance.Options.UseForeColor = True
        Me.lblCopyright.Appearance.Options.UseTextOptions = True
        Me.lblCopyright.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblCopyright.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblCopyright.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Text = "Copyright (C) DALRILIN2"
        '
        'btnClose
        '
        Me.btnClose.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnClose.Appearance.Options.UseFont = True
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(108, 32)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "閉じる"
        '
        'AboutForm
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(520, 320)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.pnlHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "バージョン情報"
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.tblHeader.ResumeLayout(False)
        Me.tblHeader.PerformLayout()
        CType(Me.picLogo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tblHeaderText.ResumeLayout(False)
        Me.tblHeaderText.PerformLayout()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        Me.pnlBody.PerformLayout()
        Me.tblBody.ResumeLayout(False)
        Me.tblBody.PerformLayout()
        CType(Me.pnlLinks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLinks.ResumeLayout(False)
        Me.pnlLinks.PerformLayout()
        Me.tblLinks.ResumeLayout(False)
        Me.tblLinks.PerformLayout()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblHeader As TableLayoutPanel
    Friend WithEvents picLogo As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents tblHeaderText As TableLayoutPanel
    Friend WithEvents lblAppName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblVersion As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblBody As TableLayoutPanel
    Friend WithEvents lblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblEnvironment As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblNotice As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlLinks As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblLinks As TableLayoutPanel
    Friend WithEvents lnkLatestVersion As LinkLabel
    Friend WithEvents lnkDalrilinSite As LinkLabel
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblCopyright As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnClose As DevExpress.XtraEditors.SimpleButton
End Class
