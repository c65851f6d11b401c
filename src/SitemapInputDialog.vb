' Collects a sitemap URL in a modal dialog. On load it sizes the buttons, footer and form height
' to fit their content and positions the form relative to its owner. OK stays disabled while the
' text box is blank, and a confirmed OK sets DialogResult.OK so the caller can read the trimmed
' SitemapUrl.
Imports DevExpress.XtraEditors
Imports PageCaptureDiffChecker.Services

Public Class SitemapInputDialog

    Public Sub New()

        InitializeComponent()

        ' デザイナーが設定していない残りプロパティをここで補完する
        AppIconHelper.ApplyAppIcon(Me)

    End Sub

    Public Property SitemapUrl As String
        Get
            ' A null Text is treated as empty and the result is trimmed, so callers never receive
            ' surrounding spaces.
            Return If(txtSitemapUrl.Text, String.Empty).Trim()
        End Get
        Set(value As String)
            txtSitemapUrl.Text = If(value, String.Empty).Trim()
        End Set
    End Property

    Private Sub SitemapInputDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormLocationHelper.EnsureButtonFitsText(btnOk, Nothing)
        FormLocationHelper.EnsureButtonFitsText(btnCancel, Nothing)
        ' The footer grows to fit the taller button plus its vertical padding and 6 pixels, but
        ' never shrinks below its designed height.
        pnlFooter.Height = Math.Max(
            pnlFooter.Height,
            Math.Max(btnOk.Height, btnCancel.Height) + pnlFooter.Padding.Vertical + 6
        )
        PerformLayout()

        ' For example, a body of 120, padding of 16 and a footer of 50 give 196; the form grows
        ' only if its client area is shorter than that.
        Dim desiredHeight As Integer = tblBody.PreferredSize.Height +
                                       pnlBody.Padding.Vertical +
                                       pnlFooter.Height +
                                       10
        If desiredHeight > ClientSize.Height Then
            ClientSize = New Size(ClientSize.Width, desiredHeight)
        End If
        UpdateOkButtonState()
        FormLocationHelper.ApplyChildFormLocation(Me, Owner)
    End Sub

    ''' <summary>
    ''' Both events are handled so the OK button's state follows every text change.
    ''' </summary>
    Private Sub txtSitemapUrl_EditValueChanged(sender As Object, e As EventArgs) Handles txtSitemapUrl.EditValueChanged, txtSitemapUrl.TextChanged
        UpdateOkButtonState()
    End Sub

    Private Sub UpdateOkButtonState()
        btnOk.Enabled = Not String.IsNullOrWhiteSpace(txtSitemapUrl.Text)
    End Sub

    Private Sub SitemapInputDialog_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        txtSitemapUrl.Focus()
        txtSitemapUrl.SelectAll()
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' Whitespace-only input shows a warning and keeps the dialog open without setting
        ' DialogResult.
        If String.IsNullOrWhiteSpace(txtSitemapUrl.Text) Then
            XtraMessageBox.Show(Me,
                                "読み込む sitemap.xml のURLを入力してください。",
                                "入力確認",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
            txtSitemapUrl.Focus()
            Return
        End If

        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
