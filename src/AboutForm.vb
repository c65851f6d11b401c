Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports PageCaptureDiffChecker.Services

Public Class AboutForm
    Private Const LatestVersionUrl As String = "https://dalrilin2-web.example/freesoft/"
    Private Const DalrilinUrl As String = "https://dalrilin2-web.example/"

    Public Sub New()
        InitializeComponent()
        AppIconHelper.ApplyAppIcon(Me)

        ' バージョン表示（PageCaptureDiffChecker.vbproj の Version から自動取得）
        Dim asmVer As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        If asmVer IsNot Nothing Then
            ' Revision is omitted.
            lblVersion.Text = $"バージョン {asmVer.Major}.{asmVer.Minor}.{asmVer.Build}"
        End If

        ' ロゴアイコン
        Dim logoIcon As SvgImage = SvgIconProvider.GetIcon(AppIconKey.AppLogo)
        If logoIcon IsNot Nothing Then
            picLogo.SvgImage = logoIcon
        End If
    End Sub

    ''' <summary>
    ''' Steps run in order: size the close button, grow the footer to fit it, force layout, compute
    ''' the needed height, then position the form.
    ''' </summary>
    Private Sub AboutForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormLocationHelper.EnsureButtonFitsText(btnClose, Nothing)

        ' フッター高さを確保（ボタンが重ならないよう）
        pnlFooter.Height = Math.Max(pnlFooter.Height, btnClose.Height + pnlFooter.Padding.Vertical + 6)
        ' Layout must run before the header and body heights are read.
        MyBase.PerformLayout()

        ' フォームサイズ自動調整
        Dim totalNeeded As Integer = pnlHeader.Height + tblBody.PreferredSize.Height + pnlBody.Padding.Vertical + pnlFooter.Height + 12
        ' The form only grows, never shrinks: with header 60, body 200, body padding 20 and footer
        ' 50, the need is 60+200+20+50+12 = 342, so a 300-high client area becomes 342.
        If totalNeeded > Me.ClientSize.Height Then Me.ClientSize = New Size(Me.ClientSize.Width, totalNeeded)

        ' Placed after resizing, since StartPosition is Manual.
        FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner)
    End Sub

    ''' <summary>
    ''' Both link handlers share OpenExternalUrl for launching the browser and reporting errors.
    ''' </summary>
    Private Sub lnkLatestVersion_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkLatestVersion.LinkClicked
        OpenExternalUrl(LatestVersionUrl)
    End Sub

    Private Sub lnkDalrilinSite_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkDalrilinSite.LinkClicked
        OpenExternalUrl(DalrilinUrl)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Any exception from starting the browser is caught and shown in a warning box owned by this
    ''' form, so a link click never passes an error on to the caller.
    ''' </summary>
    Private Sub OpenExternalUrl(url As String)
        Try
            ' Shell execution opens the URL in the default browser; Using tolerates a Nothing
            ' process.
            Using proc = Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
            End Using
        Catch ex As Exception
            XtraMessageBox.Show(Me,
                ErrorMessageHelper.FormatFriendlyMessage(ex, "ブラウザでURLを開く操作", url),
                "開けません", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
End Class
