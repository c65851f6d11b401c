Option Strict On
Option Explicit On

Imports DevExpress.XtraBars.Ribbon
Imports PageCaptureDiffChecker.Models
Imports PageCaptureDiffChecker.Services

Partial Public Class MainForm
    Inherits RibbonForm

    ''' <summary>プレビュー画像種別。プレビュー画像設定パネルの状態管理に使用。</summary>
    Private Enum PreviewImageKind

        ''' <summary>プレビュー画像なし。</summary>
        None

        ''' <summary>Before 画像プレビュー。</summary>
        BeforeImage

        ''' <summary>After 画像プレビュー。</summary>
        AfterImage

        ''' <summary>差分画像プレビュー。</summary>
        DiffImage
    End Enum

End Class
