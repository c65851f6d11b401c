<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SitemapInputDialog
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
        Me.pnlBody = New DevExpress.XtraEditors.PanelControl()
        Me.tblBody = New System.Windows.Forms.TableLayoutPanel()
        Me.lblDescription = New DevExpress.XtraEditors.LabelControl()
        Me.lblUrlCaption = New DevExpress.XtraEditors.LabelControl()
        Me.txtSitemapUrl = New DevExpress.XtraEditors.TextEdit()
        Me.pnlFooter = New DevExpress.XtraEditors.PanelControl()
        Me.flpFooterButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancel = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        Me.tblBody.SuspendLayout()
        CType(Me.txtSitemapUrl.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.flpFooterButtons.SuspendLayout()
        Me.SuspendLayout()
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
        Me.btnOk.Size = New System.Drawing.Size(116, 32)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "読み込む"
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
        Me.pnlBody.Controls.Add(Me.tblBody)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Padding = New System.Windows.Forms.Padding(16, 14, 16, 12)
        Me.pnlBody.TabIndex = 0
        '
        'tblBody
        '
        Me.tblBody.AutoSize = True
        Me.tblBody.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblBody.BackColor = System.Drawing.Color.Transparent
        Me.tblBody.ColumnCount = 1
        Me.tblBody.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblBody.Controls.Add(Me.lblDescription, 0, 0)
        Me.tblBody.Controls.Add(Me.lblUrlCaption, 0, 1)
        Me.tblBody.Controls.Add(Me.txtSitemapUrl, 0, 2)
        Me.tblBody.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblBody.Margin = New System.Windows.Forms.Padding(0)
        Me.tblBody.Name = "tblBody"
        Me.tblBody.RowCount = 3
        Me.tblBody.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblBody.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblBody.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        '
        'lblDescription
        '
        Me.lblDescription.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!)
        Me.lblDescription.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(65, Byte), Integer), CType(CType(85, Byte), Integer))
        Me.lblDescription.Appearance.Options.UseFont = True
        Me.lblDescription.Appearance.Options.UseForeColor = True
        Me.lblDescription.Appearance.Options.UseTextOptions = True
        Me.lblDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.lblDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDescription.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Text = "サイトのサイトマップURL（sitemap.xml 等）を入力すると、掲載されているURLを対象一覧へ自動追加します。"
        '
        'lblUrlCaption
        '
        Me.lblUrlCaption.Appearance.Font = New System.Drawing.Font("Yu Gothic UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblUrlCaption.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(27, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblUrlCaption.Appearance.Options.UseFont = True
        Me.lblUrlCaption.Appearance.Options.UseForeColor = True
        Me.lblUrlCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblUrlCaption.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.lblUrlCaption.Name = "lblUrlCaption"
        Me.lblUrlCaption.Text = "sitemap.xml のURL："
        '
        'txtSitemapUrl
        '
        Me.txtSitemapUrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSitemapUrl.Margin = New System.Windows.Forms.Padding(0)
        Me.txtSitemapUrl.Name = "txtSitemapUrl"
        Me.txtSitemapUrl.Properties.NullValuePrompt = "https://example.com/sitemap.xml"
        Me.txtSitemapUrl.Properties.NullValuePromptShowForEmptyValue = True
        Me.txtSitemapUrl.TabIndex = 0
        '
        'SitemapInputDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(500, 186)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlFooter)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SitemapInputDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "サイトマップ読込"
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        Me.pnlBody.PerformLayout()
        Me.tblBody.ResumeLayout(False)
        Me.tblBody.PerformLayout()
        CType(Me.txtSitemapUrl.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.flpFooterButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblBody As Windows.Forms.TableLayoutPanel
    Friend WithEvents lblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblUrlCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtSitemapUrl As DevExpress.XtraEditors.TextEdit
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents flpFooterButtons As Windows.Forms.FlowLayoutPanel
    Friend WithEvents btnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancel As DevExpress.XtraEditors.SimpleButton
End Class
