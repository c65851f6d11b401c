' Holds capture and diff settings in a modal form whose public properties read and write the
' editors directly: output format, post-load wait, lazy-load scrolling, output folder and color
' tolerance. The caller sets the properties before showing the form and reads them back after it
' closes with OK. Setters clamp values into each editor's range. The folder text controls whether
' OK is enabled, and the OK click checks it again before closing. On load, the buttons and footer
' are resized and the client height is enlarged so DPI scaling does not clip any controls.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports PageCaptureDiffChecker.Services
Imports System.IO

Public Class SettingsDialog

    ''' <summary>出力形式インデックス (0=PNG, 1=JPG)。</summary>
    Public Property OutputFormatIndex As Integer
        Get
            ' Math.Max turns a SelectedIndex of -1 (nothing selected) into 0, so the getter never
            ' returns a negative index.
            Return Math.Max(0, cboFormat.SelectedIndex)
        End Get
        Set(value As Integer)
            ' Clamps to the list's real item range; with two items, 5 becomes 1 and -3 becomes 0.
            ' With an empty list, maxIndex is -1 and Max lifts the result to 0.
            Dim maxIndex As Integer = cboFormat.Properties.Items.Count - 1
            Dim safeValue As Integer = Math.Max(0, Math.Min(maxIndex, value))
            cboFormat.SelectedIndex = safeValue
        End Set
    End Property

    ''' <summary>ページ読込後の待機時間（ミリ秒）。</summary>
    Public Property WaitAfterLoadMs As Integer
        Get
            Return CInt(spnWaitMs.Value)
        End Get
        Set(value As Integer)
            ' Clamped to 0–15000 ms, so 20000 is stored as 15000.
            spnWaitMs.Value = Math.Max(0, Math.Min(15000, value))
        End Set
    End Property

    ''' <summary>遅延読み込み対策（自動スクロール）の有効状態。</summary>
    Public Property EnableLazyLoadScroll As Boolean
        Get
            Return chkLazyScroll.Checked
        End Get
        Set(value As Boolean)
            chkLazyScroll.Checked = value
        End Set
    End Property

    ''' <summary>保存先フォルダのパス。</summary>
    Public Property OutputFolder As String
        Get
            ' Trimmed on both read and write, so surrounding spaces never reach the caller's path.
            Return If(txtOutputFolder.Text, String.Empty).Trim()
        End Get
        Set(value As String)
            txtOutputFolder.Text = (If(value, String.Empty)).Trim()
        End Set
    End Property

    ''' <summary>差分判定の許容色差 (0〜50)。大きいほど微妙な色差を同一とみなします。</summary>
    Public Property ColorTolerance As Integer
        Get
            Return CInt(spnTolerance.Value)
        End Get
        Set(value As Integer)
            ' Clamped to the 0–50 range shown in the tooltip; 80 becomes 50.
            spnTolerance.Value = Math.Max(0, Math.Min(50, value))
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        AppIconHelper.ApplyAppIcon(Me)
        InitializeTooltips()
    End Sub

    Private Sub SettingsDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormLocationHelper.EnsureButtonFitsText(btnOk, Nothing)
        FormLocationHelper.EnsureButtonFitsText(btnCancel, Nothing)

        ' The footer only grows, never shrinks: it takes the taller button's height plus vertical
        ' padding and a 6-pixel margin.
        pnlFooter.Height = Math.Max(pnlFooter.Height,
                                    Math.Max(btnOk.Height, btnCancel.Height) + pnlFooter.Padding.Vertical + 6)

        ' Runs after the footer resize because the required height includes pnlFooter.Height.
        AdjustDialogHeightForDpi()
        UpdateOkButtonState()
        ' Owner が設定済みの状態でモニタ判定して中央配置
        FormLocationHelper.ApplyChildFormLocation(Me, Owner)
    End Sub

    ''' <summary>
    ''' Handling both events keeps the OK button in step whether the text is typed or committed as
    ''' an edit value.
    ''' </summary>
    Private Sub txtOutputFolder_EditValueChanged(sender As Object, e As EventArgs) _
        Handles txtOutputFolder.EditValueChanged, txtOutputFolder.TextChanged
        UpdateOkButtonState()
    End Sub

    Private Sub UpdateOkButtonState()
        btnOk.Enabled = Not String.IsNullOrWhiteSpace(txtOutputFolder.Text)
    End Sub

    Private Sub InitializeTooltips()
        ' The count check avoids an index error when the editor has no buttons.
        If txtOutputFolder.Properties.Buttons.Count > 0 Then
            txtOutputFolder.Properties.Buttons(0).ToolTip = "保存先フォルダを参照して選択します"
        End If

        SetSuperTip(spnWaitMs, "ページ読込後の待機時間",
                    "ページ読込完了後に撮影を開始するまでの待機時間です。動きのあるサイトや画像の多いページでは 1000〜2000（1〜2秒）を推奨します。")

        SetSuperTip(chkLazyScroll, "遅延読み込み画像の自動表示",
                    "ONにするとページ最下部まで自動でスクロールしてから撮影するため、スクロールで表示される画像も漏れなく撮影できます。")

        SetSuperTip(spnTolerance, "差分判定の許容色差 (0〜50)",
                    "色の差がこの値以下なら変更なしとみなします。0で完全一致、8前後で文字のわずかなにじみ差を抑えられます。")
    End Sub

    Private Sub SetSuperTip(target As Control, title As String, body As String)
        If target Is Nothing Then
            Return
        End If

        Dim setupArgs As New SuperToolTipSetupArgs()
        setupArgs.Title.Text = title
        setupArgs.Contents.Text = body

        Dim superTip As New SuperToolTip()
        superTip.Setup(setupArgs)
        toolTipControllerSettings.SetSuperTip(target, superTip)
    End Sub

    ''' <summary>
    ''' DPI スケーリング後のコントロール寸法を PerformLayout で確定させ、
    ''' 全コントロールが見えるよう ClientSize を TableLayoutPanel の実サイズに基づいて補正します。
    ''' </summary>
    Private Sub AdjustDialogHeightForDpi()
        Me.PerformLayout()

        ' For example, a 300 px table with 20 px padding, a 50 px footer and a 10 px margin needs
        ' 380 px. A 350 px client area grows to 380 px, while a 400 px one is left as it is.
        Dim requiredHeight As Integer = tblMain.PreferredSize.Height +
                                        pnlBody.Padding.Vertical +
                                        pnlFooter.Height + 10

        If requiredHeight > Me.ClientSize.Height Then
            Me.ClientSize = New Size(Me.ClientSize.Width, requiredHeight)
        End If
    End Sub

    Private Sub txtOutputFolder_ButtonClick(sender As Object, e As ButtonPressedEventArgs) _
        Handles txtOutputFolder.ButtonClick
        folderBrowserDialog.Description = "撮影画像の保存先フォルダを選択してください"
        folderBrowserDialog.ShowNewFolderButton = True
        Dim current = If(txtOutputFolder.Text, String.Empty).Trim()
        ' Only an existing folder is preselected; otherwise the browser keeps its previous or
        ' default path.
        If Not String.IsNullOrWhiteSpace(current) AndAlso Directory.Exists(current) Then
            folderBrowserDialog.SelectedPath = current
        End If
        If folderBrowserDialog.ShowDialog(Me) = DialogResult.OK Then
            txtOutputFolder.Text = folderBrowserDialog.SelectedPath
        End If
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) _
        Handles btnOk.Click
        ' Checked independently of the button state. An empty folder shows a warning, returns
        ' focus to the field and leaves the dialog open.
        If String.IsNullOrWhiteSpace((If(txtOutputFolder.Text, String.Empty)).Trim()) Then
            XtraMessageBox.Show(Me, "保存先フォルダを指定してください。", "入力確認",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtOutputFolder.Focus()
            Return
        End If

        ' Setting DialogResult is what makes ShowDialog return OK to the caller.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
